Imports System.IO

''' <summary>
''' Abstraction of the Options objects to make handling of the different Version simpler
''' </summary>
''' <remarks></remarks>
Friend Class MyProgramOptions
    ''' <summary>
    ''' Object managing reading and writing of the options
    ''' </summary>
    ''' <remarks></remarks>
    Private _Options As VALRETIA.Framework.Config.ProgramOptions
    ''' <summary>
    ''' Private options
    ''' </summary>
    ''' <remarks></remarks>
    Private _privateConfig As ToolPrivatePreferences
    ''' <summary>
    ''' Global options
    ''' </summary>
    ''' <remarks></remarks>
    Private _GlobalConfig As TolTablePreferences
    ''' <summary>
    ''' True if a valid Global Preference file has been found
    ''' </summary>
    ''' <remarks></remarks>
    Private _GlobalPrefFound As Boolean = False
    ''' <summary>
    ''' True if a valid Global Preference file has been found, but invalid or unreadable
    ''' </summary>
    ''' <remarks></remarks>
    Private _GlobalPrefError As Boolean = False
    ''' <summary>
    ''' Path where the Global Preference file is located
    ''' </summary>
    ''' <remarks></remarks>
    Private _GlobalPath As String
    ''' <summary>
    ''' Name used by application in the options
    ''' </summary>
    ''' <remarks></remarks>
    Private Const MY_NAME As String = "ClsTab"
    ''' <summary>
    ''' Path where the Private Preference file is located relative to the User Application Data Path
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PRIVATE_CONFIG_FILE_SUB_PATH = "VALRETIA\VALRETIA_Tools"
    ''' <summary>
    ''' Name of the Private Preference file
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PRIVATE_CONFIG_FILE_NAME = "ClsTab.xml"

    Sub New(ByVal GPath As String)
        _Options = New VALRETIA.Framework.Config.ProgramOptions(MY_NAME)
        _Options.GlobalOptType = VALRETIA.Framework.Config.ProgramOptions.OptTypeGlobal.VALRETIA_Tools
        _Options.PrivateOptType = VALRETIA.Framework.Config.ProgramOptions.OptTypePrivate.VALRETIATool
        Me.GlobalPath = GPath
        ' GlobalPath must be assigned before this call, because InitProfiles reads it.
        InitProfiles()
    End Sub
    ''' <summary>
    ''' Get/Set path to Global Preferences
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property GlobalPath() As String
        Get
            Return _GlobalPath
        End Get
        Set(ByVal Value As String)
            _GlobalPath = Value
        End Set
    End Property
    ''' <summary>
    ''' Get/Set Private Preferences
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property PrivateConfig() As ToolPrivatePreferences
        Get
            Return _privateConfig
        End Get
        Set(ByVal Value As ToolPrivatePreferences)
            Dim oldPrefs As ToolPrivatePreferences = _privateConfig
            _privateConfig = Value
            ' Assigning Nothing clears the field but leaves the previous object registered
            ' with _Options.
            If (Not _Options Is Nothing) And (Not _privateConfig Is Nothing) Then
                _Options.RemovePrivateOption(oldPrefs)
                _Options.AddPrivateOption(_privateConfig)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Get Global Preferences
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property GlobalConfig() As TolTablePreferences
        Get
            Return _GlobalConfig
        End Get
    End Property
    ''' <summary>
    ''' True if Global Preferences file has been found
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property HasGlobalPrefs() As Boolean
        Get
            Return _GlobalPrefFound
        End Get
    End Property
    ''' <summary>
    ''' Error Text for the last reading of the Global Preferences
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property GlobalPrefsError() As String
        Get
            ' Empty when the shared file was found and read without error.
            GlobalPrefsError = ""
            If _GlobalPrefError Then
                GlobalPrefsError = _Options.GlobalError
            ElseIf Not _GlobalPrefFound Then
                ' temp only satisfies the parameter list; its value is not used.
                Dim temp As Integer
                GlobalPrefsError = VALRETIATool.ToolNls.GetNLString("MessageText.NoPreferenceFile", temp, _Options.GlobalFileName)
            Else
                GlobalPrefsError = ""
            End If
        End Get
    End Property
    ''' <summary>
    ''' Name of the Global Preference file (either found or expceted)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property GlobalPrefsFilename() As String
        Get
            Return _Options.GlobalFileName
        End Get
    End Property
    ''' <summary>
    ''' Name of the Private Preference file (either found or expceted)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property PrivatePrefsFilename() As String
        Get
            Return _Options.PrivateFileName
        End Get
    End Property
    ''' <summary>
    ''' Path used to store the updated Options from preference upgrade
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property GlobalPrefsUserPath() As String
        Get
            Dim DefaultConfigPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)
            DefaultConfigPath = Path.Combine(DefaultConfigPath, PRIVATE_CONFIG_FILE_SUB_PATH)
            DefaultConfigPath = Path.Combine(DefaultConfigPath, "Upgrade")
            Return DefaultConfigPath
        End Get
    End Property
    ''' <summary>
    ''' Name of the global preferences using only the file name and not the full path
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GlobalConfigFilename() As String
        Get
            ' The shared file and the per-user file therefore have the same file name.
            Return PRIVATE_CONFIG_FILE_NAME
        End Get
    End Property
    ''' <summary>
    ''' Read existing User Preferences
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ReadMyUserChanges()
        ' If reading fails, the per-user file is deleted and recreated with defaults, then
        ' read again. The user's earlier settings are lost.
        _Options.ReadUserChanges()
        If Not _Options.PrivateInitialized Then
            ' If reading the xml file is not successful, may be the xml file is corrupted
            ' In this case, we just overwrite with default values to re-initialize the corrupted options file
            File.Delete(_Options.PrivateFileName)
            _Options.InitializePrivate()
            _Options.ReadUserChanges()
        End If
    End Sub
    ''' <summary>
    ''' Save User Preferences
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SaveMyUserChanges()
        _Options.SaveUserChanges()
    End Sub
    ''' <summary>
    ''' Save an updated version of the given preferences in the Application Data\VALRETIA\VALRETIA_Tools directory
    ''' </summary>
    ''' <param name="NewOpt">Preference file to be saved</param>
    ''' <param name="NewVersion">New Version number</param>
    ''' <remarks></remarks>
    Public Sub SaveToUserUpgradePath(ByVal NewOpt As TolTablePreferences, ByVal NewVersion As Integer)
        Dim UserPath As String = ""
        UserPath = GlobalPrefsUserPath
        ' If the folder cannot be created, only a message box is shown. Nothing is saved and
        ' the caller is not told.
        If Not Directory.Exists(UserPath) Then
            Try
                Directory.CreateDirectory(UserPath)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                Exit Sub
            End Try
        End If

        ' Create Option file Structure
        Dim opt As New VALRETIA.Framework.Config.ProgramOptions(MY_NAME)
        opt.GlobalOptType = _Options.GlobalOptType
        ' Same file name as the shared file, but placed in the per-user Upgrade folder.
        opt.GlobalFileName = Path.Combine(UserPath, GlobalConfigFilename)

        ' Add Option Object
        opt.AddGlobalOption(NewOpt)

        If File.Exists(opt.GlobalFileName) Then
            ' For example, with version 1 an existing upgrade file is kept as
            ' "ClsTab.xml.Bak1". An older backup with that name is replaced.
            Dim bakName As String = opt.GlobalFileName & ".Bak" & NewVersion.ToString
            ' File.Move throws when the target exists, hence the delete first.
            If File.Exists(bakName) Then
                File.Delete(bakName)
            End If
            File.Move(opt.GlobalFileName, bakName)
        End If
        ' Runs after the move, so the earlier file survives as the backup.
        opt.InitializeGlobal(True)
    End Sub
    ''' <summary>
    ''' Initialize Options
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitProfiles()
        ' create the option object 
        PrivateConfig = New ToolPrivatePreferences

        ''''''''''''''''''''''''''''''
        ' Read PrivatePreference File
        ''''''''''''''''''''''''''''''
        _Options.PrivatePath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\VALRETIA\VALRETIA_Tools"
        _Options.InitializePrivate()

        ''''''''''''''''''''''''''''''
        ' Read Global Preference File
        ''''''''''''''''''''''''''''''
        If GlobalPath = "" Then
            ' Global Path not initialized, so no need to read global preferences
            Exit Sub
        End If
        _Options.GlobalFileName = GlobalPath & "\" & GlobalConfigFilename
        ' GlobalConfig stays Nothing. GlobalPrefsError then returns the no-file message.
        If Not System.IO.File.Exists(_Options.GlobalFileName) Then
            ' No Global File found
            Exit Sub
        End If
        ' Prepare to read Global Preferences
        _GlobalConfig = New TolTablePreferences
        ' Must be registered before InitializeGlobal so the read fills this object.
        _Options.AddGlobalOption(_GlobalConfig)

        ' Read Preferences from File 
        _GlobalPrefFound = True
        ' _GlobalPrefFound is already True here, so it stays True even when reading fails.
        ' _GlobalPrefError tells those cases apart.
        _GlobalPrefError = Not _Options.InitializeGlobal(False)
        ' This check also runs after a failed read, using whatever version values the object
        ' holds.
        If _GlobalPrefFound AndAlso _GlobalConfig.FilePrefsVersion <> _GlobalConfig.ToolPrefsVersion Then
            ' Found Global Preferencs file but not correct version
            _GlobalPrefFound = False
            ' Takes the outdated object out of _Options. UpgradeGlobalPrefs registers its
            ' replacement.
            _Options.RemoveGlobalOption(_GlobalConfig)
            ' Try to upgrade Global Preferences
            If UpgradeGlobalPrefs(_GlobalConfig.FilePrefsVersion, _GlobalConfig.ToolPrefsVersion) Then
                ' Update done. GlobalConfig object is automatically updated by Options at the preference reading
                _GlobalConfig = CType(_Options.GetGlobalOptionByType(GetType(TolTablePreferences)), TolTablePreferences)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Upgrade Global Preferences to ToolPrefsVersion
    ''' </summary>
    ''' <param name="FromVersion">Version of the existing Global preference file</param>
    ''' <param name="ToVersion">Expected version</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function UpgradeGlobalPrefs(ByVal FromVersion As Integer, ByVal ToVersion As Integer) As Boolean
        Dim txt As String
        Dim UserPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)
        Dim UserGlobalName As String = ""
        Dim GlobalPath As String = ""
        Dim OldPrefs As TolTablePreferences0 = Nothing
        Dim NewPrefs As TolTablePreferences = Nothing

        ' Initializations
        UpgradeGlobalPrefs = False
        ' Same folder as GlobalPrefsUserPath.
        UserPath = Path.Combine(UserPath, PRIVATE_CONFIG_FILE_SUB_PATH)
        UserPath = Path.Combine(UserPath, "Upgrade")
        If Not Directory.Exists(UserPath) Then
            Try
                Directory.CreateDirectory(UserPath)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                Exit Function
            End Try
        End If
        ' User Global Name
        UserGlobalName = Path.Combine(UserPath, GlobalConfigFilename)
        ' Current Global Preference name
        GlobalPath = _Options.GlobalFileName

        ' Upgrade from previous versions to Actual
        For version As Integer = FromVersion To ToVersion - 1
            Select Case version
                Case 0
                    OldPrefs = New TolTablePreferences0
                    NewPrefs = New TolTablePreferences
                    ' Lowest preferences found. Read them
                    If UpgradeGlobalFromPreviousVersion(OldPrefs, GlobalPath, NewPrefs) Then
                        ' Must save an updated User version
                        SaveToUserUpgradePath(NewPrefs, version + 1)
                    Else
                        ' The outdated file could not be read: nothing is upgraded or saved.
                        Exit Function
                    End If
                Case 1
                    ' Any version from 1 up throws NotImplementedException, which leaves
                    ' through InitProfiles and the constructor.
                    Throw New NotImplementedException("No Options Version 2 defined")
                Case Else
                    Throw New NotImplementedException("Unknown Options Version")
            End Select
        Next
        If Not NewPrefs Is Nothing Then
            _Options.AddGlobalOption(NewPrefs)
        End If
        ' Shown once the old file has been read and its upgraded copy saved.
        txt = VALRETIATool.ToolNls.GetNLString("MessageText.WrongPreferenceVersion", Nothing, UserGlobalName, Path.GetDirectoryName(GlobalPath))
        MsgBox(txt, MsgBoxStyle.Exclamation)
        UpgradeGlobalPrefs = True
    End Function
    ''' <summary>
    ''' Read Preferences of a previous Version version and store them in a TolTablePreferences object.
    ''' </summary>
    ''' <param name="OldOpt">Outdated Preferences to read</param>
    ''' <param name="OldOptFile">Name of the Outdated Preferences file</param>
    ''' <param name="NewOpt">Preference file update</param>
    ''' <returns></returns>
    ''' <remarks>Function returns false if the outdated preference file cannot be read</remarks>
    Private Function UpgradeGlobalFromPreviousVersion(ByVal OldOpt As TolTablePreferences0, ByVal OldOptFile As String, ByRef NewOpt As TolTablePreferences) As Boolean
        ' A separate ProgramOptions keeps the old-format object out of _Options.
        Dim opt As New VALRETIA.Framework.Config.ProgramOptions(MY_NAME)
        opt.GlobalOptType = VALRETIA.Framework.Config.ProgramOptions.OptTypeGlobal.VALRETIA_Tools
        opt.GlobalFileName = OldOptFile

        ' Read preference file for the old preferences
        opt.AddGlobalOption(OldOpt)
        opt.InitializeGlobal(False)

        ' Upgrade preferences
        If opt.GlobalInitialized Then
            ' Only runs when the outdated file was read.
            NewOpt.UpgradeFromPreviousVersion(OldOpt)
            Return True
        Else
            Return False
        End If
    End Function
End Class

Friend Class DimTolList
    Friend TolList As SortedList(Of String, SEDimTolInfoEx)

    Friend Sub New()
        TolList = New SortedList(Of String, SEDimTolInfoEx)
    End Sub
    ''' <summary>
    ''' Builds a text key so the sorted list orders and de-duplicates entries. Entries with
    ''' equal value, style and tolerance strings (or class) share a key. Only the first one
    ''' added is kept.
    ''' </summary>
    Friend Sub Add(ByRef TolInfo As SEDimTolInfoEx)
        If Not TolInfo Is Nothing Then
            With TolInfo
                Dim DimText As String = ""
                ' Scaling by 1000 moves three decimals in front of the point before the
                ' four-decimal format. For example, 0.025 becomes "0000000025.0000".
                Dim DimValue As Single = .Value * 1000
                If .HasTolerance Then
                    ' The fixed ten-digit, zero-padded width makes string order follow numeric
                    ' order for non-negative values.
                    DimText = Format(DimValue, "0000000000.0000") & ":" & .StyleName & ":" & .UpperTolString & ":" & .LowerTolString
                ElseIf .HasClass Then
                    DimText = Format(DimValue, "0000000000.0000") & ":" & .StyleName & ":" & .Class
                End If
                ' If neither HasTolerance nor HasClass is set, DimText stays "". All such
                ' entries then share one key.
                If Not TolList.ContainsKey(DimText) Then
                    TolList.Add(DimText, TolInfo)
                Else
                    ' TolInfo is ByRef, so the caller's variable is cleared when a duplicate
                    ' is rejected. The caller can detect the rejection this way.
                    TolInfo = Nothing
                End If
            End With
        End If
    End Sub


End Class
