''' <summary>The message boxes that the tested code shows, closed by the test itself.</summary>
Friend Module MessageBoxes
    ''' <summary>Runs Action and closes each message box that it shows; returns how many it showed.</summary>
    Friend Function ClosingMessageBoxes(ByVal Action As Action) As Integer
        Dim Closed As Integer = 0
        Using Timer As New System.Windows.Forms.Timer With {.Interval = 200}
            AddHandler Timer.Tick, Sub()
                                       For Each Box As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).ToList
                                           Box.Close()
                                           Closed += 1
                                       Next
                                   End Sub
            Timer.Start()
            Action()
        End Using
        Return Closed
    End Function
End Module
