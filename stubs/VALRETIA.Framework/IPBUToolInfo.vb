' Stand-in for the tool host's interface VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo, which
' can't be had: what a tool tells the host about itself. Only the members that the parts implement.

Namespace VALRETIATool.VALRETIAToolInterfaces1

    Public Interface IPBUToolInfo
        Function GetLanguage() As String
        Sub SetLanguage(ByVal Language As String)
        Function GetToolShortName() As String
        Function GetToolName() As String
        Function GetToolDescription() As String
        Function GetToolIndex() As Integer
        Function GetToolKey() As String
        Function GetToolSEVersion() As Integer
    End Interface

End Namespace
