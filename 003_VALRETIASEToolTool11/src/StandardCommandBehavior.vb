''' <summary>
''' Smallest concrete behavior, with two states, idle and active. InitStep just asks the handler to
''' switch to the next step from 0, and each event hook keeps the base default.
''' </summary>
Friend Class StandardCommandBehavior
    Inherits CommandBehavior

    Public Overrides ReadOnly Property StepStatesType() As System.Type
        Get
            Return GetType(CommandStepStates)
        End Get
    End Property

    Friend Overrides Function InitStep(ByVal SController As BehaviorHandler) As BehaviorHandler.StateResult
        Return SController.SwitchState(BehaviorHandler.SwitchTransition.Next, 0)
    End Function

    Private Enum CommandStepStates As Integer
        STEP_Idle = 0
        STEP_Active = 1
    End Enum
End Class
