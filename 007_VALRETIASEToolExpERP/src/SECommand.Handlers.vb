''' <summary>
''' Joins the command's handlers to the Solid Edge command and mouse events: activation,
''' deactivation, termination and idle always, key presses and mouse clicks when the command asks
''' for them.
''' </summary>
Partial Class SECommand

   Private Sub AddAllHandlers(ByVal HasDialog As Boolean, ByVal DoMouseEvents As Boolean, ByVal DoKeyboardEvents As Boolean)
      AddHandler _SECommand.Activate, AddressOf CmdActivateHandler
      AddHandler _SECommand.Deactivate, AddressOf CmdDeactivateHandler
      AddHandler _SECommand.Terminate, AddressOf CmdTerminateHandler
      AddHandler _SECommand.Idle, AddressOf CmdIdleHandler
      If DoKeyboardEvents Then AddHandler _SECommand.KeyPress, AddressOf CmdKeyPressHandler
      If DoMouseEvents Then
         _SEMouse = _SECommand.Mouse
         AddHandler _SEMouse.MouseClick, AddressOf MouseClickHandler
      End If
   End Sub

   Private Sub RemoveAllHandlers(ByVal HasDialog As Boolean, ByVal DoMouseEvents As Boolean, ByVal DoKeyboardEvents As Boolean)
      RemoveHandler _SECommand.Activate, AddressOf CmdActivateHandler
      RemoveHandler _SECommand.Deactivate, AddressOf CmdDeactivateHandler
      RemoveHandler _SECommand.Terminate, AddressOf CmdTerminateHandler
      RemoveHandler _SECommand.Idle, AddressOf CmdIdleHandler
      If DoKeyboardEvents Then RemoveHandler _SECommand.KeyPress, AddressOf CmdKeyPressHandler
      If DoMouseEvents AndAlso _SEMouse IsNot Nothing Then
         RemoveHandler _SEMouse.MouseClick, AddressOf MouseClickHandler
         _SEMouse = Nothing
      End If
   End Sub

End Class
