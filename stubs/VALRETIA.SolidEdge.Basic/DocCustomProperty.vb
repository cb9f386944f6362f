' Stand-in for GetDocCustomProperty of the maker's library VALRETIA.SolidEdge.Basic, which can't be
' had: reads a custom property of a Solid Edge document.

Namespace VALRETIA.SolidEdge.Basic

    Public Module DocCustomProperty

        ''' <summary>The text of the document's custom property of that name; "" when it has none.</summary>
        Public Function GetDocCustomProperty(ByVal Doc As SolidEdgeFramework_VALRETIA.SolidEdgeDocument, ByVal Name As String) As String
            For Each Prop As SolidEdgeFramework_VALRETIA.Property In Doc.Properties.Item("Custom")
                If String.Equals(Prop.Name, Name, StringComparison.OrdinalIgnoreCase) Then Return CStr(Prop.Value)
            Next
            Return ""
        End Function

    End Module

End Namespace
