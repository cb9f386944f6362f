''' <summary>
''' Joins the host command's events to the handlers of CommandHandler, and parts them again.
''' </summary>
Partial Class CommandHandler

    ''' <summary>
    ''' Activate, deactivate, terminate and idle are always joined; key presses and the mouse's
    ''' clicks only when the command definition asks for them.
    ''' </summary>
    Private Sub AddAllHandlers(ByVal DoDialog As Boolean, ByVal DoMouseEvents As Boolean, ByVal DoKeyboardEvents As Boolean)
        AddHandler _SECommand.Activate, AddressOf CmdActivateHandler
        AddHandler _SECommand.Deactivate, AddressOf CmdDeactivateHandler
        AddHandler _SECommand.Terminate, AddressOf CmdTerminateHandler
        AddHandler _SECommand.Idle, AddressOf CmdIdleHandler
        If DoKeyboardEvents Then
            AddHandler _SECommand.KeyPress, AddressOf CmdKeyPressHandler
        End If
        If DoMouseEvents Then
            _SEMouse = _SECommand.Mouse
            AddHandler _SEMouse.MouseClick, AddressOf MouseClickHandler
        End If
    End Sub

    Private Sub RemoveAllHandlers(ByVal DoDialog As Boolean, ByVal DoMouseEvents As Boolean, ByVal DoKeyboardEvents As Boolean)
        RemoveHandler _SECommand.Activate, AddressOf CmdActivateHandler
        RemoveHandler _SECommand.Deactivate, AddressOf CmdDeactivateHandler
        RemoveHandler _SECommand.Terminate, AddressOf CmdTerminateHandler
        RemoveHandler _SECommand.Idle, AddressOf CmdIdleHandler
        If DoKeyboardEvents Then
            RemoveHandler _SECommand.KeyPress, AddressOf CmdKeyPressHandler
        End If
        If DoMouseEvents Then
            RemoveHandler _SEMouse.MouseClick, AddressOf MouseClickHandler
            ToolBase.ReleaseCOM(_SEMouse)
            _SEMouse = Nothing
        End If
    End Sub

End Class
