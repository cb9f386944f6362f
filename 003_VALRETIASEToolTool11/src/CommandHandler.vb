' Wraps one Solid Edge command run for this tool. StartCommand stores the definition, creates a
' BehaviorHandler and a transient or persistent Solid Edge command, and starts it. The Cmd*Handler
' and MouseClickHandler routines pass activation, deactivation, idle, key and mouse events to the
' definition's behavior. The dialog list and _ActiveDialogIndex are shared state: ActivateDialog
' selects a form, FormSwitchDisplay and FormToTop show, hide or raise it, and RemoveAllDialogs
' closes them. _IsStarted and _IsDeactivated track the lifecycle, so a reactivation restores the
' dialog instead of initializing again.
Imports System.Windows.Forms
Imports SolidEdgeFramework_VALRETIA


Partial Class CommandHandler
    Private _CommandID As Integer = 0
    Private _Parent As ToolCommands
    Private _CmdDefinition As CommandDefinition
    Private _BehaviorHnd As BehaviorHandler
    Private _SECommand As SolidEdgeFramework_VALRETIA.Command
    Private _SEMouse As SolidEdgeFramework_VALRETIA.Mouse
    ''' <summary>
    ''' -1 means no active dialog; while it holds, ActiveDialog returns Nothing and the display
    ''' methods do nothing.
    ''' </summary>
    Private _ActiveDialogIndex As Integer = -1
    Private _Dialogs As List(Of System.Windows.Forms.Form) = New List(Of System.Windows.Forms.Form)
    Private _IsStarted As Boolean = False
    Private _IsDeactivated As Boolean = False

    ''' <summary>
    ''' The private parameterless constructor forces every handler to be created with its owning
    ''' ToolCommands.
    ''' </summary>
    Private Sub New()
    End Sub

    Friend Sub New(ByVal parent As ToolCommands)
        _Parent = parent
    End Sub

    Friend ReadOnly Property CommandID() As Integer
        Get
            Return _CommandID
        End Get
    End Property

    Friend ReadOnly Property Parent() As ToolCommands
        Get
            Return _Parent
        End Get
    End Property

    Friend ReadOnly Property CmdDefinition() As CommandDefinition
        Get
            Return _CmdDefinition
        End Get
    End Property

    Friend ReadOnly Property BehaviorHnd() As BehaviorHandler
        Get
            Return _BehaviorHnd
        End Get
    End Property

    Friend ReadOnly Property Dialogs() As List(Of System.Windows.Forms.Form)
        Get
            Return _Dialogs
        End Get
    End Property

    Friend ReadOnly Property ActiveDialog() As System.Windows.Forms.Form
        Get
            If _ActiveDialogIndex >= 0 Then
                Return _Dialogs.Item(_ActiveDialogIndex)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Friend ReadOnly Property ActiveDialogIndex() As Integer
        Get
            Return _ActiveDialogIndex
        End Get
    End Property

    Friend ReadOnly Property SEMouse As SolidEdgeFramework_VALRETIA.Mouse
        Get
            Return _SEMouse
        End Get
    End Property

    Friend Property IsStarted() As Boolean
        Get
            Return _IsStarted
        End Get
        Set(value As Boolean)
            _IsStarted = value
        End Set
    End Property

    Friend Property IsDeactivated() As Boolean
        Get
            Return _IsDeactivated
        End Get
        Set(value As Boolean)
            _IsDeactivated = value
        End Set
    End Property

    ''' <summary>
    ''' Returns False without starting for a null definition or a missing Solid Edge application;
    ''' the command id and behavior handler are already replaced before the application check. User
    ''' options are reloaded on every start.
    ''' </summary>
    Public Function StartCommand(ByVal CmdDefinition As CommandDefinition) As Boolean
        If CmdDefinition Is Nothing Then
            Return False
        End If
        _CommandID = CmdDefinition.CommandID
        _CmdDefinition = CmdDefinition
        _BehaviorHnd = New BehaviorHandler(Me)

        VALRETIATool.ToolOptions.ReadMyUserChanges()

        If VALRETIATool.SEApplication Is Nothing Then
            Return False
        End If
        _IsDeactivated = False
        _IsStarted = True

        ' Dialog commands are always persistent. Otherwise RunAndTerminate selects a transient
        ' command and a persistent one is used in every other case; both branches attach handlers
        ' with the same flags before Start.
        If _CmdDefinition.DoDialog Then
            _SECommand = VALRETIATool.SEApplication.CreateCommand(SolidEdgeConstant_VALRETIA.seCommandType.seCMDPersistent)
            AddAllHandlers(_CmdDefinition.DoDialog, _CmdDefinition.DoMouseEvents, _CmdDefinition.DoKeyboardEvents)
            _SECommand.Start()
        Else
            If _CmdDefinition.RunAndTerminate Then
                _SECommand = VALRETIATool.SEApplication.CreateCommand(SolidEdgeConstant_VALRETIA.seCommandType.seCMDTransient)
            Else
                _SECommand = VALRETIATool.SEApplication.CreateCommand(SolidEdgeConstant_VALRETIA.seCommandType.seCMDPersistent)
            End If
            AddAllHandlers(_CmdDefinition.DoDialog, _CmdDefinition.DoMouseEvents, _CmdDefinition.DoKeyboardEvents)
            _SECommand.Start()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Dereferences _CmdDefinition and _SECommand, so it needs an earlier successful StartCommand.
    ''' Options are saved and dialogs removed before Done asks Solid Edge to end the command.
    ''' </summary>
    Public Sub TerminateCommand()
        If _CmdDefinition.DoDialog Then
            RemoveAllDialogs()
        Else
            If _CmdDefinition.RunAndTerminate Then
            Else
            End If
        End If
        _IsStarted = False
        VALRETIATool.ToolOptions.SaveMyUserChanges()
        _SECommand.Done = True
    End Sub

    ''' <summary>
    ''' A show request is ignored while the behavior reports FormHiddenBySteps, so a form hidden by
    ''' a step stays hidden; hiding has no such check.
    ''' </summary>
    Public Sub FormSwitchDisplay(ByVal Show As Boolean)
        If _IsDeactivated Then
            Return
        End If
        If _ActiveDialogIndex >= 0 Then
            If Show Then
                If Not _BehaviorHnd.FormHiddenBySteps Then
                    ActiveDialog.Show()
                End If
            Else
                ActiveDialog.Hide()
            End If
        End If
    End Sub

    Public Sub FormToTop()
        If _ActiveDialogIndex >= 0 Then
            If _CmdDefinition.DialogFloating Then
                If ActiveDialog.Visible Then
                    ' Switching TopMost on and straight off raises the visible floating dialog
                    ' without leaving it permanently topmost.
                    ActiveDialog.TopMost = True
                    ActiveDialog.TopMost = False
                End If
            End If
        End If
    End Sub

    Friend Sub ActivateDialog(ByVal DialogIndex As Integer, ByVal Show As Boolean)
        ' An out-of-range index, e.g. 2 with two dialogs, resets the selection to -1 instead of
        ' throwing, and nothing is shown or hidden.
        If DialogIndex >= 0 And DialogIndex < _Dialogs.Count Then
            _ActiveDialogIndex = DialogIndex
            FormSwitchDisplay(Show)
        Else
            _ActiveDialogIndex = -1
        End If
    End Sub

    Friend Sub RemoveAllDialogs()
        ' Each form is closed inside its own Try, so one failing close does not stop the rest.
        For Each d As System.Windows.Forms.Form In _Dialogs
            If d IsNot Nothing Then
                Try
                    d.Hide()
                    d.Close()
                    d = Nothing
                Catch ex As Exception
                End Try
            End If
        Next
        _Dialogs.Clear()
        _ActiveDialogIndex = -1
    End Sub

    ''' <summary>
    ''' RunAndTerminate commands always initialize. Other commands initialize only when not
    ''' deactivated and end at once if the behavior is then inactive; after a deactivation they
    ''' clear the flag, reshow the dialog and call the reactivate function. Exceptions are shown in
    ''' a message box.
    ''' </summary>
    Private Sub CmdActivateHandler()
        Try
            If _CmdDefinition.RunAndTerminate Then
                _BehaviorHnd.DoInit(Me)
            Else
                If Not _IsDeactivated Then
                    _BehaviorHnd.DoInit(Me)
                    If Not _BehaviorHnd.IsActive Then
                        _SECommand.Done = True
                    End If
                Else
                    'reactivate
                    _IsDeactivated = False
                    FormSwitchDisplay(True)
                    _BehaviorHnd.ToolCommandBehavior.ReactivateEventFunction(_BehaviorHnd)
                End If
            End If
            _IsDeactivated = False
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Hides the dialog before setting _IsDeactivated, because FormSwitchDisplay ignores calls once
    ''' the flag is set.
    ''' </summary>
    Private Sub CmdDeactivateHandler()
        FormSwitchDisplay(False)
        _BehaviorHnd.ToolCommandBehavior.DeactivateEventFunction(_BehaviorHnd)
        _IsDeactivated = True
    End Sub

    'Perform any cleanup associated with the command
    Private Sub CmdTerminateHandler()
        ' The behavior is aborted outside the Try. Dialogs, status bar text and handlers are
        ' cleared with errors ignored, then options are saved and both flags reset.
        _BehaviorHnd.SwitchState(BehaviorHandler.SwitchTransition.Abort, 0)
        Try
            If _CmdDefinition.DoDialog Then
                RemoveAllDialogs()
            End If
            ToolBase.SetStatusBar(VALRETIATool.SEApplication, "")
            RemoveAllHandlers(_CmdDefinition.DoDialog, _CmdDefinition.DoMouseEvents, _CmdDefinition.DoKeyboardEvents)
        Catch ex As Exception
        End Try
        VALRETIATool.ToolOptions.SaveMyUserChanges()
        _IsDeactivated = False
        _IsStarted = False
    End Sub

    ''' <summary>
    ''' Only floating dialogs of a non-deactivated command are managed: they are hidden while Solid
    ''' Edge is minimized and raised on each other idle call.
    ''' </summary>
    Private Sub CmdIdleHandler(ByVal lCount As Integer, ByRef pbMore As Boolean)
        If Not _IsDeactivated Then
            If _CmdDefinition.DoDialog And _CmdDefinition.DialogFloating Then
                If VALRETIATool.SEApplication.WindowState = SolidEdgeConstant_VALRETIA.seWindowState.seWindowStateMinimized Then
                    FormSwitchDisplay(False)
                Else
                    FormToTop()
                End If
            End If
        End If
    End Sub

    Private Sub CmdKeyPressHandler(ByRef KeyAscii As Short)
        Dim Result As BehaviorHandler.StateResult = _BehaviorHnd.ToolCommandBehavior.KeyPressFunction(_BehaviorHnd, KeyAscii)
        ' Success keeps the command running, NotImplemented shows a message, and any other result
        ' ends the command.
        If Result <> BehaviorHandler.StateResult.Success Then
            If Result = BehaviorHandler.StateResult.NotImplemented Then
                MsgBox("this key press is no implemented")
            Else
                _SECommand.Done = True
            End If
        End If
    End Sub

    Private Sub MouseClickHandler(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal pWindowDispatch As Object, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object)
        Dim Result As BehaviorHandler.StateResult = _BehaviorHnd.ToolCommandBehavior.MouseClickFunction(_BehaviorHnd, sButton, sShift, dX, dY, dZ, lKeyPointType, pGraphicDispatch)
        ' Uses the same result handling as key presses; the window argument is not passed to the
        ' behavior.
        If Result <> BehaviorHandler.StateResult.Success Then
            If Result = BehaviorHandler.StateResult.NotImplemented Then
                MsgBox("this mouse click is no implemented")
            Else
                _SECommand.Done = True
            End If
        End If
    End Sub

End Class
