' Runs one tool command inside the host application's command framework. StartCommand reads the
' user settings, then creates and starts a host command and wires its events; from there on the
' host drives the handlers. Activate, deactivate, idle, key and mouse events are forwarded to the
' step controller held in CommandInfo, and a True result from a step ends the command through
' Done. The _IsStarted and _IsDeactivated flags track whether a run is under way and whether the
' next activation is a resume.
Imports SolidEdgeFramework_VALRETIA
Imports VALRETIA.Framework.Text

Partial Class SECommand
   Private _TCommandInfo As CommandInfo
   Private _SECommand As SolidEdgeFramework_VALRETIA.Command
   Private _SEMouse As Mouse
   Private _IsStarted As Boolean
   Private _IsDeactivated As Boolean

   Friend ReadOnly Property TCommandInfo() As CommandInfo
      Get
         Return _TCommandInfo
      End Get
   End Property

   Friend ReadOnly Property SEMouse() As Mouse
      Get
         Return _SEMouse
      End Get
   End Property

   Friend Property IsStarted() As Boolean
      Get
         Return _IsStarted
      End Get
      Set(ByVal value As Boolean)
         _IsStarted = value
      End Set
   End Property

   Friend Property IsDeactivated() As Boolean
      Get
         Return _IsDeactivated
      End Get
      Set(ByVal value As Boolean)
         _IsDeactivated = value
      End Set
   End Property

   Sub New()

      Me.IsStarted = False
      Me.IsDeactivated = False
   End Sub

   ''' <summary>
   ''' Returns False without starting when TCInfo is Nothing or no host application is set; the user
   ''' settings are read before the host check. CreateCommand(1) is used only for a
   ''' run-and-terminate command without a dialog, and CreateCommand(2) otherwise. Handlers are
   ''' attached before Start.
   ''' </summary>
   Public Function StartCommand(ByVal TCInfo As CommandInfo) As Boolean
      If TCInfo Is Nothing Then
         Return False
      End If

      _TCommandInfo = TCInfo

      MyOptions.ReadMyUserChanges()

      If SEApplication Is Nothing Then Return False

      _IsDeactivated = False
      _IsStarted = True

      If _TCommandInfo.HasDialog Then
         _SECommand = SEApplication.CreateCommand(2)
         AddAllHandlers(TCommandInfo.HasDialog, _TCommandInfo.DoMouseEvents, _TCommandInfo.DoKeyboardEvents)
         _SECommand.Start()
      Else
         If _TCommandInfo.RunAndTerminate Then
            _SECommand = SEApplication.CreateCommand(1)
         Else
            _SECommand = SEApplication.CreateCommand(2)
         End If
         AddAllHandlers(TCommandInfo.HasDialog, _TCommandInfo.DoMouseEvents, _TCommandInfo.DoKeyboardEvents)

         _SECommand.Start()
      End If
      Return True
   End Function

   ''' <summary>
   ''' Only hides the first dialog and sets Done; handler removal and saving the settings are in
   ''' CmdTerminateHandler.
   ''' </summary>
   Public Sub TerminateCommand()
      If _TCommandInfo.HasDialog Then
         If _TCommandInfo.Dialogs(0) IsNot Nothing Then _TCommandInfo.Dialogs(0).Hide()
      End If
      _IsStarted = False
      _SECommand.Done = True
   End Sub

#Region "Command event handlers"
   ''' <summary>
   ''' A run-and-terminate command reinitializes its steps on every activation. Otherwise a resume
   ''' after deactivation calls the reactivate function, and a first activation initializes the
   ''' steps and ends the command at once if they did not become active. Errors go to a message box
   ''' instead of the host.
   ''' </summary>
   Private Sub CmdActivateHandler()
      Try
         If _TCommandInfo.RunAndTerminate Then
            _TCommandInfo.ToolSteps.DoInit(_TCommandInfo)
         Else
            If _IsDeactivated Then


               _TCommandInfo.ToolSteps.DoReactivateFunction()
            Else
               _TCommandInfo.ToolSteps.DoInit(_TCommandInfo)
               If Not _TCommandInfo.ToolSteps.IsActive Then _SECommand.Done = True
            End If
         End If
         _IsDeactivated = False
      Catch ex As Exception
         MsgBox(ex.Message)
      End Try
   End Sub

   Private Sub CmdDeactivateHandler()
      _TCommandInfo.ToolSteps.DoDeactivateFunction()
      _IsDeactivated = True
   End Sub

   ''' <summary>
   ''' The step machine is aborted first. Failures while clearing the status bar or removing
   ''' handlers are ignored, so the user settings are still saved and both flags reset.
   ''' </summary>
   Private Sub CmdTerminateHandler()
      _TCommandInfo.ToolSteps.SwitchState(CmdStepController.SwitchTransition.Abort, 0)
      Try
         SetStatusBar(SEApplication, "")

         RemoveAllHandlers(TCommandInfo.HasDialog, _TCommandInfo.DoMouseEvents, _TCommandInfo.DoKeyboardEvents)
      Catch ex As Exception
      End Try
      _SECommand = Nothing
      MyOptions.SaveMyUserChanges()
      _IsDeactivated = False
      _IsStarted = False
   End Sub

   ''' <summary>
   ''' Skipped while deactivated; otherwise the dialog's on-top state follows the host window, True
   ''' only while the host is minimized.
   ''' </summary>
   Private Sub CmdIdleHandler(ByVal lCount As Integer, ByRef pbMore As Boolean)
      If Not _IsDeactivated Then
         If SEApplication.WindowState = SeWindowState.seWindowStateMinimize Then
            _TCommandInfo.DialogToTop(True)
         Else
            _TCommandInfo.DialogToTop(False)
         End If
      End If
   End Sub

   ''' <summary>
   ''' A True result from the current step ends the command; the mouse handler below works the same
   ''' way.
   ''' </summary>
   Private Sub CmdKeyPressHandler(ByRef KeyAscii As Short)
      If _TCommandInfo.ToolSteps.DoStepKeyPress(KeyAscii) Then
         _SECommand.Done() = True
      End If
   End Sub

   Private Sub MouseClickHandler(ByVal sButton As Short, ByVal sShift As Short, _
         ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal pWindowDispatch As Object, _
         ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object)
      If _TCommandInfo.ToolSteps.DoStepMouseClick(sButton, sShift, dX, dY, dZ, lKeyPointType, pGraphicDispatch) Then
         _SECommand.Done() = True
      End If
   End Sub

#End Region

End Class
