Imports Microsoft.Win32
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
    ''' Called by the host with its application and the culture that the tool info settled on. The
    ''' global preferences are looked for in the folder that the tools' registry key names.
    ''' </summary>
    Public Sub StartTool(ByVal Appl As SolidEdgeFramework_VALRETIA.Application, ByVal Language As String)
        SEApplication = Appl
        ToolNls = New NLS(MY_SHORT_NAME, Language, GetLanguageSource(My.Application.Info.DirectoryPath))
        ToolOptions = New MyProgramOptions(CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\VALRETIA\SE Tools\Version " & MY_SE_VERSION_STR, "GlobalPreferencesPath", "")))
        MyCommands = New ToolCommands
    End Sub
End Module
