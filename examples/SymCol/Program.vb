' The host's part for the SymCol tool: the (stand-in) application with a draft, the tool info, the
' tool's start and the host's button for command 0.
Module Program

    Sub Main()
        Dim App As New Application
        Dim Draft As SolidEdgeDraft_VALRETIA.DraftDocument = App.Documents.Add("SolidEdge.DraftDocument")
        Dim Sheet As SolidEdgeDraft_VALRETIA.Sheet = Draft.ActiveSheet
        AddSymbol(Sheet, 0.05, "Ra 3,2", "")
        AddSymbol(Sheet, 0.1, "Rz 16", "")
        AddSymbol(Sheet, 0.15, "Ra 1,6", "geschliffen")
        AddSymbol(Sheet, 0.2, "", "").Requirements = "x"
        AddSymbol(Sheet, 0.25, "Ra 3,2", "")
        Dim Link As SolidEdgeDraft_VALRETIA.ModelLink = Draft.ModelLinks.Add("C:\Models\Shaft.par")
        Dim Custom As Properties = CType(Link.ModelDocument, SolidEdgeDocument).Properties.Item("Custom")
        Custom.Add("Surfaces", "(1)Ra 6,3")
        Custom.Add("GeneralSymbol", "(x)(2)Rz 25")

        Dim Info As New VALRETIAToolInfo
        Info.SetLanguage("en-US")
        Console.WriteLine(Info.GetToolShortName & ": " & Info.GetToolName & " - " & Info.GetToolDescription)
        StartTool(App, Info.GetLanguage, "")
        For Each Cmd As CommandDefinition In MyCommands.CommandDefinitions
            Console.WriteLine("Command " & Cmd.CommandID & ": " & Cmd.CommandText & " (" & Cmd.CommandToolTip & "), activation " & MyCommands.GetActivation(Cmd.CommandID, App))
        Next

        Console.WriteLine("Starting command 0 ...")
        Try
            MyCommands.StartCommand(0)
        Catch ex As Exception
            ' Without a display the tool's message box about SurfaceDialog can't open either.
            Console.WriteLine("Command 0 stopped at SurfaceDialog (WPF): " & ex.GetBaseException.Message)
        End Try
    End Sub

    ''' <summary>A surface finish symbol on a leader point; SymbolType 7 (no display) with one letter is a placeholder.</summary>
    Private Function AddSymbol(ByVal Sheet As SolidEdgeDraft_VALRETIA.Sheet, ByVal x As Double, ByVal Roughness As String, ByVal Method As String) As SurfaceFinishSymbol
        Dim Symbol As SurfaceFinishSymbol = Sheet.SurfaceFinishSymbols.AddByTerminator(Sheet.Points2d.Add(x, 0.2), x, 0.2)
        Symbol.SurfaceFinishSymbol = If(Roughness = "", SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants.igDimSurfaceTextureNonDisplaySymbol, SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants.igDimSurfaceTextureRemovalRequired)
        Symbol.SamplingLength = Roughness
        Symbol.ProductionMethod = Method
        Return Symbol
    End Function

End Module
