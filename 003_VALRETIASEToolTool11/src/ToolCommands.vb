' Owns the tool's command definitions and its environment mapping, and keeps at most one
' CommandHandler running. The constructor builds the definitions from language keys and gives
' command 0 fixed behavior, dialog and run settings. It then maps the Drafting environment
' category to command 0. StartCommand terminates any started handler before creating a new one,
' and TerminateCommand ends the current one. CurrentCommand reports a handler only while it is
' started.
Imports VALRETIA.SETool.Tool11.ToolBase


Friend Class ToolCommands
    Private _CommandDefinitions As List(Of CommandDefinition)
    Private _Environments As List(Of EnvCommands)
    ''' <summary>
    ''' _PreviousCommand holds the handler that is being terminated during a switch or shutdown.
    ''' </summary>
    Private _RunningCommand As CommandHandler = Nothing
    Private _PreviousCommand As CommandHandler = Nothing
    Private _HelpFile As String
    Private _TestActivation As Boolean

    Public Sub New()
        _CommandDefinitions = InitCommandList()
        _Environments = InitEnvironmentList()
    End Sub

    Friend ReadOnly Property CommandDefinitions() As List(Of CommandDefinition)
        Get
            Return _CommandDefinitions
        End Get
    End Property

    Friend ReadOnly Property Environments() As List(Of EnvCommands)
        Get
            Return _Environments
        End Get
    End Property

    ''' <summary>
    ''' A handler ended by its own terminate handler stays in _RunningCommand but is reported here
    ''' as Nothing.
    ''' </summary>
    Friend ReadOnly Property CurrentCommand() As CommandHandler
        Get
            If _RunningCommand IsNot Nothing Then
                If _RunningCommand.IsStarted Then
                    Return _RunningCommand
                End If
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property SolidEdgeVersion() As Integer
        Get
            Return GetSEVersion(VALRETIATool.SEApplication)
        End Get
    End Property
    Public ReadOnly Property SolidEdgeMaintenancePack() As Integer
        Get
            Return GetSEMPVersion(VALRETIATool.SEApplication)
        End Get
    End Property

    Public Property HelpFile() As String
        Get
            Return _HelpFile
        End Get
        Set(value As String)
            _HelpFile = value
        End Set
    End Property

    Public Property TestActivation() As Boolean
        Get
            Return _TestActivation
        End Get
        Set(value As Boolean)
            _TestActivation = value
        End Set
    End Property

    Public Sub StartCommand(ByVal CmdID As Integer)
        ' Valid ids run from 0 to the definition count minus one; with one definition, id 1 shows
        ' a message and returns.
        If CmdID < 0 Or CmdID > _CommandDefinitions.Count() - 1 Then
            MsgBox("command not implemented " & CmdID.ToString)
            Return
        End If

        If _RunningCommand IsNot Nothing Then
            If _RunningCommand.IsStarted Then
                If _RunningCommand.CmdDefinition.DoDialog Then
                    Try
                        _RunningCommand.RemoveAllDialogs()
                    Catch ex As Exception

                    End Try
                End If
                ' _RunningCommand is cleared before the old handler terminates, so CurrentCommand
                ' already returns Nothing during its teardown. Its dialogs are removed here with
                ' errors ignored, and TerminateCommand removes them again.
                _PreviousCommand = _RunningCommand
                _RunningCommand = Nothing
                _PreviousCommand.TerminateCommand()
            End If
        End If
        _RunningCommand = New CommandHandler(Me)
        ' If this start fails, the handler stays assigned with IsStarted False, so CurrentCommand
        ' returns Nothing.
        _RunningCommand.StartCommand(_CommandDefinitions(CmdID))
    End Sub

    Public Sub TerminateCommand()
        If _RunningCommand IsNot Nothing Then
            If _RunningCommand.IsStarted Then
                ' A previous handler that is still started means an earlier switch did not finish.
                ' It is only reported, and both references are cleared after termination.
                If _PreviousCommand IsNot Nothing Then
                    If _PreviousCommand.IsStarted Then
                        MsgBox("Error command is still running")
                    End If
                End If
                _PreviousCommand = _RunningCommand
                _RunningCommand.TerminateCommand()
                _RunningCommand = Nothing
                _PreviousCommand = Nothing
            End If
        End If
    End Sub

    Public Function GetActivation(ByVal CmdId As Integer, ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application) As Integer
        ' Returns activation for the given command
        '
        ' IF tool not available:   0  (0x00)
        ' ELSE:                    1  Enabled (0b 0000 0001)

        If Not _TestActivation Then
            Return 1
        End If

        ' With TestActivation on, id 0 returns 1; any other id falls out of the Select and returns
        ' the default 0.
        Select Case CmdId
            Case 0
                Return 1
        End Select
    End Function

    Private Function InitCommandList() As List(Of CommandDefinition)
        Dim myAbort As Boolean = False
        Dim cmdList As New List(Of CommandDefinition)
        ' Switching TestActivation on makes GetActivation check each command id.
        TestActivation = True

        ' Index i reads language keys prefixed Cmd{i+1}.
        For i As Integer = 0 To MY_TOOL_COMMAND_COUNT - 1
            Dim MyCmd As New CommandDefinition(i)
            ' Errors from every key are ORed into myAbort, so one failed lookup marks the whole
            ' load; the definition is still added.
            MyCmd.CommandText = GetLangText(i, "cmdText", myAbort)
            MyCmd.CommandToolTip = GetLangText(i, "CmdToolTip", myAbort)
            MyCmd.CommandGroup = GetLangText(i, "CmdGroup", myAbort)
            MyCmd.CommandIcon = GetLangText(i, "CmdIcon", myAbort)
            MyCmd.CommandStyle = GetLangInt(i, "CmdStyle", myAbort)
            MyCmd.CommandStatusText = GetLangText(i, "CmdStatusText", myAbort)
            cmdList.Add(MyCmd)
        Next

        ' These settings index cmdList(0) directly, so MY_TOOL_COMMAND_COUNT must be at least 1.
        ' Command 0 is persistent and opens a SurfaceDialog.
        cmdList(0).RunAndTerminate = False
        cmdList(0).Behavior = New ToolBehavior_GenSymbList()
        cmdList(0).DoDialog = True
        cmdList(0).DialogTypes.Add(GetType(SurfaceDialog))

        Return cmdList
    End Function

    Private Function InitEnvironmentList() As List(Of EnvCommands)
        Dim envList As New List(Of EnvCommands)
        Dim EnvCmd As New EnvCommands
        EnvCmd.Catid = "{08244193-B78D-11D2-9216-00C04F79BE98}".ToLower() ' Drafting environment 
        EnvCmd.CommandIDs = New System.Collections.ObjectModel.Collection(Of Integer) From {0}
        envList.Add(EnvCmd)
        Return envList
    End Function

    Private Function GetLangText(ByVal index As Integer, ByVal name As String, ByRef FoundError As Boolean) As String
        Dim txt As String
        Dim tip As String
        Dim RC As Integer
        ' For index 0 and name "CmdToolTip", the key is "Cmd1.CmdToolTip".
        tip = String.Format("Cmd{0}." & name, (index + 1).ToString())
        txt = VALRETIATool.ToolNls.GetNLString(tip, RC)
        FoundError = FoundError Or ShowLangFileError(RC, tip)
        Return txt
    End Function

    Private Function GetLangInt(ByVal index As Integer, ByVal name As String, ByRef FoundError As Boolean) As Integer
        Dim txt As Integer
        Dim tip As String
        Dim RC As Integer
        tip = String.Format("Cmd{0}." & name, (index + 1).ToString())
        ' RC reports the lookup outcome; the returned value is used even when RC is nonzero.
        txt = VALRETIATool.ToolNls.GetNLInt(tip, RC)
        FoundError = FoundError Or ShowLangFileError(RC, tip)
        Return txt
    End Function


    ''' <summary>
    ''' Shows one exclamation box for each failed lookup and returns True for any nonzero RC. Codes
    ''' 1 to 3 select the message, and other nonzero codes show empty text.
    ''' </summary>
    Private Function ShowLangFileError(ByVal RC As Integer, ByVal Tip As String) As Object
        Dim Temp As Boolean = False
        Dim LangError As String = ""

        If RC <> 0 Then
            If RC = 1 Then
                LangError = "Key: " & Tip & " not found"
            ElseIf RC = 2 Then
                LangError = "Substitute error: " & Tip
            ElseIf RC = 3 Then
                LangError = "Value error: " & Tip
            End If
            MsgBox(LangError, MsgBoxStyle.Exclamation, MY_SHORT_NAME)
            Temp = True
        End If
        ShowLangFileError = Temp
    End Function

End Class
