''' <summary>
''' Provides a minimal behavior with two step states, Idle and Active. Its initial step switches
''' straight to Idle with a Next transition, and its command-bar, dialog-init and dialog-save hooks
''' do nothing, so CreateForms and RemoveAllDialogs call them without effect.
''' </summary>
Friend Class StandardCommandBehavior
    Inherits CommandBehavior

#Region "Initialise State machine"
    Friend Overrides ReadOnly Property StepStatesType() As Type
        Get
            Return GetType(StandardCommandBehavior.CommandStepStates)
        End Get
    End Property

    Friend Overrides Function InitStep(ByVal BHandler As BehaviorHandler) As BehaviorHandler.StateResult
        Return BHandler.SwitchState(BehaviorHandler.SwitchTransition.Next, StandardCommandBehavior.CommandStepStates.STEP_Idle)
    End Function

#Region "Step 0 Define States "
    Friend Enum CommandStepStates
        STEP_Idle = 0
        STEP_Active = 1
    End Enum

#End Region
#End Region

#Region "ToolCommand Functions"

    Friend Overrides Sub InitCommandBar(ByVal CmdHandler As CommandHandler)

    End Sub

    Friend Overrides Sub InitDialog(ByVal CmdHandler As CommandHandler, ByVal DialogIndex As Integer)

    End Sub

    Friend Overrides Sub SaveDialog(ByVal CmdHandler As CommandHandler, ByVal DialogIndex As Integer, ByVal DialogInfo As IDialog.DialogDisplayInformation)

    End Sub
#End Region
End Class
