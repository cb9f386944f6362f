Imports VALRETIA.Framework.Text

''' <summary>
''' The tool's start, and what all its parts read: the host application, the language texts, the
''' options and the commands.
''' </summary>
Public Module VALRETIATool
    Friend SEApplication As SolidEdgeFramework_VALRETIA.Application
    Friend ToolNls As NLS
    Friend ToolOptions As MyProgramOptions
    Friend MyCommands As ToolCommands

    ''' <summary>
    ''' Called by the host with its application, the culture that the tool info settled on and the
    ''' folder of the global preferences ("" for none).
    ''' </summary>
    Public Sub StartTool(ByVal Appl As SolidEdgeFramework_VALRETIA.Application, ByVal Language As String, ByVal GlobalPath As String)
        SEApplication = Appl
        ToolNls = New NLS(MY_SHORT_NAME, Language, GetLanguageSource(My.Application.Info.DirectoryPath))
        ToolOptions = New MyProgramOptions(GlobalPath)
        MyCommands = New ToolCommands
    End Sub
End Module
