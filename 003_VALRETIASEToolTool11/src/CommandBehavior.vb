''' <summary>
''' Base class for the step-driven command behaviors that a BehaviorHandler runs. A subclass names
''' its step enum through StepStatesType, must supply InitStep, and overrides only the event hooks
''' it handles. Each default hook shows a message box. The mouse and key defaults return
''' NotImplemented, while the SwitchFunction default returns Continue, so a step change still goes
''' ahead.
''' </summary>
Friend MustInherit Class CommandBehavior

    MustOverride ReadOnly Property StepStatesType() As System.Type

    Friend MustOverride Function InitStep(ByVal SController As BehaviorHandler) As BehaviorHandler.StateResult

    Friend Overridable Sub ReactivateEventFunction(ByVal SController As BehaviorHandler)
        MsgBox("Reactivate function not implemented", , "Surface Texture Summary")
    End Sub

    Friend Overridable Sub DeactivateEventFunction(ByVal SController As BehaviorHandler)
        MsgBox("Deactivate function not implemented", , "Surface Texture Summary")
    End Sub

    Friend Overridable Function MouseClickFunction(ByVal SController As BehaviorHandler, ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object) As BehaviorHandler.StateResult
        MsgBox("Mouse click not implemented", , "Surface Texture Summary")
        Return BehaviorHandler.StateResult.NotImplemented
    End Function

    Friend Overridable Function KeyPressFunction(ByVal SController As BehaviorHandler, ByRef KeyAscii As Short) As BehaviorHandler.StateResult
        MsgBox("Key press not implemented", , "Surface Texture Summary")
        Return BehaviorHandler.StateResult.NotImplemented
    End Function

    ''' <summary>
    ''' SwitchToStep is ByRef so an override can send the handler to another step; this default
    ''' leaves it as passed.
    ''' </summary>
    Friend Overridable Function SwitchFunction(ByVal SController As BehaviorHandler, ByVal NewStep As Integer, ByRef SwitchToStep As Integer) As BehaviorHandler.StateResult
        MsgBox("Switched to step " & NewStep & ", not implemented", , "Surface Texture Summary")
        Return BehaviorHandler.StateResult.Continue
    End Function
End Class
