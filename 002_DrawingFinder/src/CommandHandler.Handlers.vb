''' <summary>
''' The other half of CommandHandler: how a command starts (CmdStartResult) and the attaching and
''' detaching of the host command's and mouse's event handlers.
''' </summary>
Partial Friend Class CommandHandler

    ''' <summary>
    ''' Result of a behaviour's InitStep: Success is the step machine's Continue.
    ''' </summary>
    Friend Enum CmdStartResult
        Success = BehaviorHandler.StateResult.Continue
    End Enum

    ''' <summary>
    ''' Attaches the handlers to the host command: activate, deactivate and terminate always, idle for
    ''' a command with a form, key press and mouse click when the command asks for them.
    ''' </summary>
    Private Sub AddAllHandlers(ByVal DoDialog As Boolean, ByVal DoMouse As Boolean, ByVal DoKeyboard As Boolean)
        AddHandler _SECommand.Activate, AddressOf CmdActivateHandler
        AddHandler _SECommand.Deactivate, AddressOf CmdDeactivateHandler
        AddHandler _SECommand.Terminate, AddressOf CmdTerminateHandler
        If DoDialog Then AddHandler _SECommand.Idle, AddressOf CmdIdleHandler
        If DoKeyboard Then AddHandler _SECommand.KeyPress, AddressOf CmdKeyPressHandler
        If DoMouse Then
            _SEMouse = _SECommand.Mouse
            AddHandler _SEMouse.MouseClick, AddressOf MouseClickHandler
        End If
    End Sub

    Private Sub RemoveAllHandlers(ByVal DoDialog As Boolean, ByVal DoMouse As Boolean, ByVal DoKeyboard As Boolean)
        RemoveHandler _SECommand.Activate, AddressOf CmdActivateHandler
        RemoveHandler _SECommand.Deactivate, AddressOf CmdDeactivateHandler
        RemoveHandler _SECommand.Terminate, AddressOf CmdTerminateHandler
        If DoDialog Then RemoveHandler _SECommand.Idle, AddressOf CmdIdleHandler
        If DoKeyboard Then RemoveHandler _SECommand.KeyPress, AddressOf CmdKeyPressHandler
        If DoMouse AndAlso _SEMouse IsNot Nothing Then
            RemoveHandler _SEMouse.MouseClick, AddressOf MouseClickHandler
            _SEMouse = Nothing
        End If
    End Sub

End Class
