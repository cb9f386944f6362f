''' <summary>
''' Per-user preferences of the tool: the dialog position.
''' </summary>
<CategoryAttribute("VALRETIAToolPrivatePreferences"), XmlRootAttribute("ClsTabPrivate")>
Public Class ToolPrivatePreferences
    Public Property Form1Left As Integer = 0
    Public Property Form1Top As Integer = 0
End Class
