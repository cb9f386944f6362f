''' <summary>
''' Runs the steps of a command's behavior. Each step is entered through the behavior's
''' SwitchFunction, which may name the step to go on with through SwitchToStep; a step that names
''' none waits there until the next SwitchState. Abort (or an Error) ends the command.
''' </summary>
Friend Class BehaviorHandler

    Friend Enum SwitchTransition
        [Next]
        Abort
    End Enum

    Friend Enum StateResult
        Success
        [Continue]
        Abort
        [Error]
        NotImplemented
    End Enum

    Private _Parent As CommandHandler
    Private _IsActive As Boolean = False
    Private _CurrentStep As Integer = 0
    Private _UserPrompt As String = ""
    Private _FormHiddenBySteps As Boolean = False

    Friend Sub New(ByVal Parent As CommandHandler)
        _Parent = Parent
    End Sub

    Friend ReadOnly Property Parent() As CommandHandler
        Get
            Return _Parent
        End Get
    End Property

    Friend ReadOnly Property CmdDefinition() As CommandDefinition
        Get
            Return _Parent.CmdDefinition
        End Get
    End Property

    Friend ReadOnly Property ToolCommandBehavior() As CommandBehavior
        Get
            Return _Parent.CmdDefinition.Behavior
        End Get
    End Property

    ''' <summary>True from DoInit until the command is aborted.</summary>
    Friend ReadOnly Property IsActive() As Boolean
        Get
            Return _IsActive
        End Get
    End Property

    ''' <summary>The prompt of the current step, shown on the host's status bar.</summary>
    Friend Property UserPrompt() As String
        Get
            Return _UserPrompt
        End Get
        Set(ByVal value As String)
            _UserPrompt = value
            ToolBase.SetStatusBar(VALRETIATool.SEApplication, value)
        End Set
    End Property

    ''' <summary>While set, the active dialog stays hidden; clearing it shows the dialog.</summary>
    Friend Property FormHiddenBySteps() As Boolean
        Get
            Return _FormHiddenBySteps
        End Get
        Set(ByVal value As Boolean)
            _FormHiddenBySteps = value
            _Parent.FormSwitchDisplay(Not value)
        End Set
    End Property

    Friend Sub ActivateDialog(ByVal DialogIndex As Integer)
        _Parent.ActivateDialog(DialogIndex, True)
    End Sub

    ''' <summary>
    ''' Starts the behavior at step 0 through its InitStep; an Error or Abort leaves it inactive,
    ''' which makes the caller end the command.
    ''' </summary>
    Friend Sub DoInit(ByVal Parent As CommandHandler)
        _Parent = Parent
        _CurrentStep = 0
        _IsActive = True
        Dim Result As StateResult = ToolCommandBehavior.InitStep(Me)
        If Result = StateResult.Error Or Result = StateResult.Abort Then
            _IsActive = False
        End If
    End Sub

    ''' <summary>
    ''' Next enters ToStep, or the step after the current one when ToStep is 0, and follows the steps
    ''' that each SwitchFunction names. Abort ends the command; it does nothing once inactive.
    ''' </summary>
    Friend Function SwitchState(ByVal Transition As SwitchTransition, ByVal ToStep As Integer) As StateResult
        If Not _IsActive Then
            Return StateResult.Abort
        End If
        If Transition = SwitchTransition.Abort Then
            _IsActive = False
            _CurrentStep = 0
            If _Parent.IsStarted Then
                _Parent.TerminateCommand()
            End If
            Return StateResult.Abort
        End If

        Dim NewStep As Integer = If(ToStep > 0, ToStep, _CurrentStep + 1)
        Dim Result As StateResult
        Do
            Dim SwitchToStep As Integer = -1
            _CurrentStep = NewStep
            Result = ToolCommandBehavior.SwitchFunction(Me, NewStep, SwitchToStep)
            If Result = StateResult.Abort Or Result = StateResult.Error Then
                SwitchState(SwitchTransition.Abort, 0)
                Return Result
            End If
            NewStep = SwitchToStep
        Loop While NewStep >= 0
        Return Result
    End Function

End Class
