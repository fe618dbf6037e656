''' <summary>
''' Abstract base for one command's step logic, driven by BehaviorHandler. DoInit reads
''' StepStatesType to build the step list and then calls InitStep, and DoTransition calls
''' SwitchFunction on every move to a step. Subclasses must supply the step enum, the init step, and
''' the command bar and dialog setup and save. The overridable event handlers here only show a
''' message box and return NotImplemented, except SwitchFunction, which returns Continue.
''' </summary>
Friend MustInherit Class CommandBehavior

    ''' <summary>
    ''' The names of this enum become the step list. Index 0 is the idle step, because DoTransition
    ''' treats step 0 as abort.
    ''' </summary>
    Friend MustOverride ReadOnly Property StepStatesType() As Type
    Friend MustOverride Function InitStep(ByVal BHandler As BehaviorHandler) As BehaviorHandler.StateResult

    Friend MustOverride Sub InitCommandBar(ByVal CmdHandler As CommandHandler)

    Protected Sub New()

    End Sub

    Friend Overridable Sub ReactivateEventFunction(ByVal BHandler As BehaviorHandler)
        MsgBox("Reactivate function not implemented", MsgBoxStyle.OkOnly, "Drawing Finder")
    End Sub

    Friend Overridable Sub DeactivateEventFunction(ByVal BHandler As BehaviorHandler)
        MsgBox("Deactivate function not implemented", MsgBoxStyle.OkOnly, "Drawing Finder")
    End Sub

    Friend Overridable Function MouseClickFunction(ByVal BHandler As BehaviorHandler, ByVal sButton As Short, _
                                         ByVal sShift As Short, ByVal dX As Double, _
                                         ByVal dY As Double, ByVal dZ As Double, _
                                         ByVal lKeyPointType As Integer, _
                                         ByVal pGraphicDispatch As Object) As BehaviorHandler.StateResult

        MsgBox("Mouse click not implemented", MsgBoxStyle.OkOnly, "Drawing Finder")
        Return BehaviorHandler.StateResult.NotImplemented
    End Function

    Friend Overridable Function KeyPressFunction(ByVal BHandler As BehaviorHandler, ByRef KeyAscii As Short) As BehaviorHandler.StateResult
        MsgBox("Key press not implemented", MsgBoxStyle.OkOnly, "Drawing Finder")
        Return BehaviorHandler.StateResult.NotImplemented
    End Function

    ''' <summary>
    ''' This default never assigns SwitchToStep, so the caller's 0 stays and DoTransition runs no
    ''' extra substep. Returning Continue keeps the command active.
    ''' </summary>
    Friend Overridable Function SwitchFunction(ByVal BHandler As BehaviorHandler, ByVal NewStep As Integer, ByRef SwitchToStep As Integer) As BehaviorHandler.StateResult
        MsgBox("Switched to step " & NewStep & ", not implemented", MsgBoxStyle.OkOnly, "Drawing Finder")
        Return BehaviorHandler.StateResult.Continue
    End Function

    ''' <summary>
    ''' Function called to Init the dialog
    ''' Put in here a common function or leave commented out
    ''' when all dialogs defined ?
    ''' </summary>
    Friend MustOverride Sub InitDialog(ByVal CmdHandler As CommandHandler, ByVal DialogIndex As Integer)
    ''' <summary>
    ''' Function called to close the dialog (OK-button)
    ''' Put in here a common function or leave commented out
    ''' when all dialogs defined ?
    ''' </summary>
    Friend MustOverride Sub SaveDialog(ByVal CmdHandler As CommandHandler, ByVal DialogIndex As Integer, ByVal DialofInfo As IDialog.DialogDisplayInformation)
End Class
