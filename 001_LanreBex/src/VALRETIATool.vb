Imports VALRETIA.Framework.Text

''' <summary>
''' The tool's start: the host calls StartTool with its application, the language and the folder
''' of the global preferences; the table functions (TolTabelle) and the dialog model read
''' what StartTool sets here.
''' </summary>
Public Module VALRETIATool
    Public Const MY_SHORT_NAME As String = "ClsTab"
    Friend SEApplication As SolidEdgeFramework_VALRETIA.Application
    Friend ToolOptions As MyProgramOptions
    Friend ToolNls As NLS

    ''' <summary>
    ''' Returns GlobalPrefsError: empty when the global preferences were read.
    ''' </summary>
    Public Function StartTool(ByVal Appl As SolidEdgeFramework_VALRETIA.Application, ByVal Language As String, ByVal GlobalPath As String) As String
        SEApplication = Appl
        ToolNls = New NLS(MY_SHORT_NAME, Language, ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath))
        If ToolNls.LastError <> "" Then ToolNls.Language = "en-US"
        ToolOptions = New MyProgramOptions(GlobalPath)
        ToolOptions.ReadMyUserChanges()
        TolTabelle.SETable = New SE_Table
        Return ToolOptions.GlobalPrefsError
    End Function
End Module
