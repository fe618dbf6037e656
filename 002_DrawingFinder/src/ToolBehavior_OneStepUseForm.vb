''' <summary>
''' Drives a command that shows one dialog. InitStep blanks the prompt and the status bar, opens
''' dialog 0 and switches to the next state, while SwitchFunction lets any positive step continue
''' and aborts on 0 or below. After the base call, InitDialog copies floating state, position and
''' size for dialog 0 from the command's private config into the dialog information. SaveDialog
''' writes the same five fields back, so what one save records is what the next init restores
''' through that config. Reactivation puts the stored prompt back on the status bar, and
''' deactivation does nothing. Status bar writes go through SetStatusBar, which ignores host errors.
''' </summary>
Friend Class ToolBehavior_OneStepUseForm
    Inherits StandardCommandBehavior
    Public Sub New()
        MyBase.New()
    End Sub

    Friend Overrides Function InitStep(BHandler As BehaviorHandler) As BehaviorHandler.StateResult
        BHandler.UserPrompt = ""
        SetStatusBar(BHandler.Parent.SEApplication, BHandler.UserPrompt)
        BHandler.ActivateDialog(0)
        Return BHandler.SwitchState(BehaviorHandler.SwitchTransition.Next, 0)
    End Function

    Friend Overrides Sub InitDialog(CmdHandler As CommandHandler, DialogIndex As Integer)
        MyBase.InitDialog(CmdHandler, DialogIndex)
        Dim DialogInfo As CommandHandler.DialogInformation = CmdHandler.Dialogs(DialogIndex)
        If DialogIndex = 0 Then
            DialogInfo.DialogFloating = CmdHandler.ToolOptions.PrivateConfig.FormFloating
            DialogInfo.Left = CmdHandler.ToolOptions.PrivateConfig.FormLeft
            DialogInfo.Top = CmdHandler.ToolOptions.PrivateConfig.FormTop
            DialogInfo.Width = CmdHandler.ToolOptions.PrivateConfig.FormWidth
            DialogInfo.Height = CmdHandler.ToolOptions.PrivateConfig.FormHeight
        End If
        DialogInfo = Nothing
    End Sub
    Friend Overrides Sub SaveDialog(CmdHandler As CommandHandler, DialogIndex As Integer, DialogInfo As IDialog.DialogDisplayInformation)
        MyBase.SaveDialog(CmdHandler, DialogIndex, DialogInfo)
        Dim CmdDInfo As CommandHandler.DialogInformation = CmdHandler.Dialogs(DialogIndex)
        If DialogIndex = 0 Then
            CmdHandler.ToolOptions.PrivateConfig.FormFloating = CmdDInfo.DialogFloating
            CmdHandler.ToolOptions.PrivateConfig.FormLeft = CmdDInfo.Left
            CmdHandler.ToolOptions.PrivateConfig.FormTop = CmdDInfo.Top
            CmdHandler.ToolOptions.PrivateConfig.FormWidth = CmdDInfo.Width
            CmdHandler.ToolOptions.PrivateConfig.FormHeight = CmdDInfo.Height
        End If
        CmdDInfo = Nothing
    End Sub

    Friend Overrides Function SwitchFunction(BHandler As BehaviorHandler, NewStep As Integer, ByRef SwitchToStep As Integer) As BehaviorHandler.StateResult
        If NewStep > 0 Then
            Return BehaviorHandler.StateResult.Continue
        Else
            Return BehaviorHandler.StateResult.Abort
        End If
    End Function

    Friend Overrides Sub DeactivateEventFunction(BHandler As BehaviorHandler)
    End Sub

    Friend Overrides Sub ReactivateEventFunction(BHandler As BehaviorHandler)
        SetStatusBar(BHandler.Parent.SEApplication, BHandler.UserPrompt)
    End Sub

End Class
