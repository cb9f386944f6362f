Imports VALRETIA.Framework.Text

''' <summary>
''' Tool information for the dialog model: the tool's language texts.
''' </summary>
Friend Class VALRETIAToolInfo
    ''' <summary>
    ''' The NLS of the tool's language that VALRETIATool.StartTool loaded.
    ''' </summary>
    Friend Shared Function GetNLS() As NLS
        Return VALRETIATool.ToolNls
    End Function
End Class
