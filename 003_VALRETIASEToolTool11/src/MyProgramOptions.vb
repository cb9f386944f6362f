Imports VALRETIA.Framework.Config

''' <summary>
''' The tool's options: the global preferences from SymCol.xml in the global path (the defaults when
''' there is none, as the tool needs none: MY_TOOL_NEEDS_GLOBAL_PREFS; a version 0 file is upgraded
''' as it is read), the user's private preferences, and single values kept on a sheet.
''' </summary>
Friend Class MyProgramOptions
    Private _Options As ProgramOptions
    Private _PrivateConfig As New ToolPrivatePreferences
    Private _GlobalConfig As New ToolGlobalPreferences

    Friend Sub New(ByVal GlobalPath As String)
        _Options = New ProgramOptions(MY_SHORT_NAME)
        _Options.GlobalOptType = ProgramOptions.OptTypeGlobal.VALRETIA_Tools
        _Options.PrivateOptType = ProgramOptions.OptTypePrivate.VALRETIATool
        _Options.AddPrivateOption(_PrivateConfig)
        _Options.PrivatePath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\VALRETIA\VALRETIA_Tools"
        _Options.InitializePrivate()

        If GlobalPath = "" OrElse Not File.Exists(GlobalPath & "\" & MY_SHORT_NAME & ".xml") Then
            Exit Sub
        End If
        _Options.GlobalFileName = GlobalPath & "\" & MY_SHORT_NAME & ".xml"
        _Options.AddGlobalOption(_GlobalConfig)
        _Options.InitializeGlobal(False)
        If _GlobalConfig.FilePrefsVersion < _GlobalConfig.ToolPrefsVersion Then
            ' Read the file again as version 0 and carry its values over.
            Dim OldPrefs As New ToolGlobalPreferences0
            Dim OldOptions As New ProgramOptions(MY_SHORT_NAME)
            OldOptions.GlobalFileName = _Options.GlobalFileName
            OldOptions.AddGlobalOption(OldPrefs)
            _GlobalConfig = New ToolGlobalPreferences
            If OldOptions.InitializeGlobal(False) Then
                _GlobalConfig.UpgradeFromPreviousVersion(OldPrefs)
            End If
        End If
    End Sub

    Friend ReadOnly Property GlobalConfig() As ToolGlobalPreferences
        Get
            Return _GlobalConfig
        End Get
    End Property

    Friend ReadOnly Property PrivateConfig() As ToolPrivatePreferences
        Get
            Return _PrivateConfig
        End Get
    End Property

    Friend Sub ReadMyUserChanges()
        _Options.ReadUserChanges()
    End Sub

    Friend Sub SaveMyUserChanges()
        _Options.SaveUserChanges()
    End Sub

    ''' <summary>
    ''' The value kept on the sheet under the set and attribute name, or the type's default when
    ''' there is none. Values are kept as XML text, so any type that XmlSerializer takes will do.
    ''' </summary>
    Friend Function ReadAttributesFromSheet(Of T)(ByVal Sheet As SolidEdgeDraft_VALRETIA.Sheet, ByVal SetName As String, ByVal AttrName As String) As T
        If Sheet.IsAttributeSetPresent(SetName) AndAlso Sheet.AttributeSets.Item(SetName).IsAttributePresent(AttrName) Then
            Using Reader As New StringReader(CStr(Sheet.AttributeSets.Item(SetName).Item(AttrName).Value))
                Return CType(New XmlSerializer(GetType(T)).Deserialize(Reader), T)
            End Using
        End If
        Return Nothing
    End Function

    Friend Sub SaveAttributesToSheet(Of T)(ByVal Sheet As SolidEdgeDraft_VALRETIA.Sheet, ByVal SetName As String, ByVal AttrName As String, ByVal Value As T)
        If Not Sheet.IsAttributeSetPresent(SetName) Then
            Sheet.AttributeSets.Add(SetName)
        End If
        Dim AttrSet As SolidEdgeFramework_VALRETIA.AttributeSet = Sheet.AttributeSets.Item(SetName)
        If Not AttrSet.IsAttributePresent(AttrName) Then
            AttrSet.Add(AttrName, SolidEdgeConstants_VALRETIA.AttributeTypeConstants.seStringUnicode)
        End If
        Using Writer As New StringWriter
            Dim Serializer As New XmlSerializer(GetType(T))
            Serializer.Serialize(Writer, Value)
            AttrSet.Item(AttrName).Value = Writer.ToString
        End Using
    End Sub
End Class
