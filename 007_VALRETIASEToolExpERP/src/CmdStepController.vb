''' <summary>
''' Runs a command as a small state machine whose steps are the names of an enum, with index 0 as
''' the idle step. DoInit starts a run, optionally through an init delegate, and SwitchState moves
''' between steps through DoTransition. DoTransition calls the switch delegate and then, from its
''' result, brings the owning CommandInfo's dialog forward, hides it or terminates the command.
''' Mouse and key events go straight to their delegates, and deactivate/reactivate hide or show the
''' dialog. _IsActive gates every transition, so DoInit must have run and set the parent before
''' SwitchState or the event methods touch the dialog.
''' </summary>
Class CmdStepController

    ''' <summary>
    ''' Index into _StepStates of the current step; 0 is the idle step, meaning no working step is
    ''' running.
    ''' </summary>
    Private _CurrentState As Integer = 0
    ''' <summary>
    ''' Enum type whose names form the step list; CurrentStepName also looks names up in it.
    ''' </summary>
    Private _StepType As Type
    Private _parent As CommandInfo = Nothing
    ''' <summary>
    ''' Enum names in value order, filled once in the constructor; its length bounds every
    ''' transition.
    ''' </summary>
    Private _StepStates() As String

    ''' <summary>
    ''' _IsInitialized is cleared again when the idle step is entered, so the next DoInit runs the
    ''' full start-up; _IsActive must be True for DoTransition to do anything.
    ''' </summary>
    Private _IsInitialized As Boolean = False
    Private _IsActive As Boolean = False
    Private _UserPrompt As String = ""
    ''' <summary>
    ''' Cleared on every mouse click and key press, and passed to the switch delegate as its status
    ''' message.
    ''' </summary>
    Private _ExtraPrompt As String = ""
    ''' <summary>
    ''' Read by CommandInfo.DialogToTop: while False, a request to show the dialog hides it instead.
    ''' </summary>
    Private _ShowDialog As Boolean = False

    Private _InitFunction As InitStepDelegate
    Private _DelReactivateFunction As CommandEventDelegate
    Private _DelDeactivateFunction As CommandEventDelegate
    Private _DelMouseClickFunction As MouseClickDelegate
    Private _DelKeyPressFunction As KeyPressDelegate
    Private _DelSwitchFunction As SwitchStateDelegate

    Public Delegate Sub CommandEventDelegate(ByVal SController As CmdStepController)
    Public Delegate Function InitStepDelegate(ByVal SController As CmdStepController) As StateResult
    Public Delegate Function KeyPressDelegate(ByVal SController As CmdStepController, ByRef KeyAscii As Short) As StateResult
    Public Delegate Function MouseClickDelegate(ByVal SController As CmdStepController, ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object) As StateResult
    Public Delegate Function SwitchStateDelegate(ByVal SController As CmdStepController, ByVal NewStep As Integer, ByVal AddStatusMessage As String) As StateResult

    ''' <summary>
    ''' Fallback step list for the parameterless constructor: one idle step and one working step.
    ''' </summary>
    Private Enum DefaultCommandStepStates
        STEP_Idle
        STEP_Active
    End Enum

    Public Sub New()
        _StepType = GetType(DefaultCommandStepStates)
        FillStepList(_StepType)
    End Sub
    ''' <summary>
    ''' StepEnumType must be an enum type; its name with the lowest value becomes the idle step at
    ''' index 0.
    ''' </summary>
    Public Sub New(ByVal StepEnumType As Type)
        _StepType = StepEnumType
        FillStepList(StepEnumType)
    End Sub
    Friend ReadOnly Property IsActive() As Boolean
        Get
            Return _IsActive
        End Get
    End Property
    Friend ReadOnly Property CurrentStep() As Integer
        Get
            Return _CurrentState
        End Get
    End Property
    Friend ReadOnly Property CurrentStepName() As String
        Get
            ' Looks the name up by enum value, whereas StepName looks it up by position; the two
            ' agree when the enum values run 0, 1, 2 and so on.
            Return System.Enum.GetName(_StepType, _CurrentState)
        End Get
    End Property
    Friend ReadOnly Property StepName(ByVal StepIndex As Integer) As String
        Get
            ' Out-of-range indices, negatives included, yield an empty string instead of an
            ' exception.
            If (StepIndex >= 0 And StepIndex < (_StepStates.Count)) = True Then
                Return _StepStates(StepIndex)
            Else
                Return ""
            End If
        End Get
    End Property

    Friend ReadOnly Property Parent() As CommandInfo
        Get
            Return _parent
        End Get
    End Property
    Friend Property UserPrompt() As String
        Get
            ' The extra prompt goes in front of the base prompt with one space, e.g. ExtraPrompt
            ' "Wrong element" and prompt "Select line" give "Wrong element Select line".
            If ExtraPrompt = "" Then
                Return _UserPrompt
            Else
                Return ExtraPrompt & " " & _UserPrompt
            End If
        End Get
        Set(ByVal strPrompt As String)
            _UserPrompt = strPrompt
        End Set
    End Property
    Friend Property ExtraPrompt() As String
        Get
            Return _ExtraPrompt
        End Get
        Set(ByVal strPrompt As String)
            _ExtraPrompt = strPrompt
        End Set
    End Property
    Friend ReadOnly Property MaxStep() As Integer
        Get
            ' This is the number of steps, one more than the highest valid index: with the default
            ' enum it is 2, while the last step is 1.
            Return _StepStates.Count
        End Get
    End Property
    Friend Property ShowDialog() As Boolean
        Get
            Return _ShowDialog
        End Get
        Set(ByVal value As Boolean)
            _ShowDialog = value
        End Set
    End Property

    Friend Property InitFunction() As InitStepDelegate
        Get
            Return _InitFunction
        End Get
        Set(ByVal value As InitStepDelegate)
            _InitFunction = value
        End Set
    End Property
    Friend Property DelReactivateFunction() As CommandEventDelegate
        Get
            Return _DelReactivateFunction
        End Get
        Set(ByVal value As CommandEventDelegate)
            _DelReactivateFunction = value
        End Set
    End Property
    Friend Property DelDeactivateFunction() As CommandEventDelegate
        Get
            Return _DelDeactivateFunction
        End Get
        Set(ByVal value As CommandEventDelegate)
            _DelDeactivateFunction = value
        End Set
    End Property
    Friend Property DelMouseClickFunction() As MouseClickDelegate
        Get
            Return _DelMouseClickFunction
        End Get
        Set(ByVal value As MouseClickDelegate)
            _DelMouseClickFunction = value
        End Set
    End Property
    Friend Property DelKeyPressFunction() As KeyPressDelegate
        Get
            Return _DelKeyPressFunction
        End Get
        Set(ByVal value As KeyPressDelegate)
            _DelKeyPressFunction = value
        End Set
    End Property
    Friend Property DelSwitchFunction() As SwitchStateDelegate
        Get
            Return _DelSwitchFunction
        End Get
        Set(ByVal value As SwitchStateDelegate)
            _DelSwitchFunction = value
        End Set
    End Property

    ''' <summary>
    ''' DoTransition tests these by their numeric values 0, 1 and 2, so their order must not change.
    ''' </summary>
    Friend Enum StateResult
        [Continue]
        Abort
        [Error]
    End Enum
    ''' <summary>
    ''' Stay re-enters the current step, Abort goes to idle (0), Next and Previous move by one, and
    ''' Jump uses the NewState argument.
    ''' </summary>
    Friend Enum SwitchTransition
        [Stay]
        Abort
        [Next]
        [Previous]
        [Jump]
    End Enum
    ''' <summary>
    ''' After a completed start-up a repeat call only reactivates; the full start-up runs again only
    ''' after the idle step clears _IsInitialized.
    ''' </summary>
    Friend Sub DoInit(ByVal parent As CommandInfo)
        If _IsInitialized = False Then
            _parent = parent
            ' Each new run allows the dialog to be shown again.
            ShowDialog = True
            If Not _InitFunction Is Nothing Then
                ' Set before the init delegate runs so that SwitchState calls made inside it are
                ' not ignored by DoTransition.
                _IsActive = True
                _IsInitialized = (_InitFunction.Invoke(Me) = StateResult.Continue)
                ' The controller stays active only if the init delegate returned Continue and also
                ' moved off the idle step; an init that leaves the state at 0 leaves the command
                ' inactive.
                If _CurrentState > 0 Then
                    _IsActive = _IsInitialized
                Else
                    _IsActive = False
                End If
            Else
                '*************************************************************************************************************************************
                'if no init function has been defined, the first step in the list is the default active state
                '*************************************************************************************************************************************
                _CurrentState = 0
                _IsInitialized = True
                _IsActive = True
                ' Next from 0 asks for step 1; with a one-name enum, index 1 wraps to 0, which
                ' enters idle and clears the active and initialized flags again.
                SwitchState(CmdStepController.SwitchTransition.Next)
            End If
        Else
            _IsActive = True
        End If
    End Sub
    ''' <summary>
    ''' Previous from step 0 asks for -1, which matches neither branch of DoTransition, so nothing
    ''' changes and Continue is returned.
    ''' </summary>
    Friend Function SwitchState(ByVal Transition As CmdStepController.SwitchTransition, Optional ByVal NewState As Integer = 0) As StateResult
        Select Case Transition
            Case SwitchTransition.Stay
                Return DoTransition(_CurrentState)
            Case SwitchTransition.Abort
                Return DoTransition(0)
            Case SwitchTransition.Next
                Return DoTransition(_CurrentState + 1)
            Case SwitchTransition.Previous
                Return DoTransition(_CurrentState - 1)
            Case SwitchTransition.Jump
                Return DoTransition(NewState)
        End Select
    End Function
    Private Function DoTransition(ByVal NewState As Integer) As StateResult
        Dim SwitchFuncResult As StateResult = StateResult.Continue

        ' Indices past the last step wrap to idle, e.g. Next from step 2 of a three-name enum asks
        ' for 3 and becomes 0.
        If NewState >= _StepStates.Count Then NewState = 0
        ' While the controller is inactive neither branch runs, and Continue is returned without
        ' calling any delegate.
        If _IsActive = True And NewState > 0 Then
            '*************************************************************************************************************************************
            'step to new state and call the corresponding step function
            '*************************************************************************************************************************************
            If Not _DelSwitchFunction Is Nothing Then
                ' The delegate runs before _CurrentState is updated, so inside it CurrentStep
                ' still reports the old step and NewStep holds the target; the step changes
                ' whatever the delegate returns.
                SwitchFuncResult = _DelSwitchFunction.Invoke(Me, NewState, ExtraPrompt)
                _CurrentState = NewState
                Select Case SwitchFuncResult
                    ' Cases use the numeric values of StateResult: 0 is Continue, 2 is Error, 1 is
                    ' Abort.
                    Case 0
                        '*************************************************************************************************************************************
                        'continuing for state result 'Continue' also shows (brings to front) the user form if it is open
                        '*************************************************************************************************************************************
                        If _parent.ActiveDialog IsNot Nothing Then _parent.DialogToTop(False)
                    Case 2
                        '*************************************************************************************************************************************
                        'for state result 'Error' the user form is hidden, and 
                        'the command will be terminated if it is not executed in 'RunAndTerminate' mode
                        '*************************************************************************************************************************************
                        If _parent.ActiveDialog IsNot Nothing Then _parent.DialogToTop(True)
                        ' In RunAndTerminate mode an Error or Abort only changes the step and
                        ' leaves the command running.
                        If _parent.RunAndTerminate = False Then
                            _parent.Parent.TerminateRunningCommand()
                        End If
                    Case 1
                        '*************************************************************************************************************************************
                        'state result 'Abort' terminates the current command if it is not executed in 'RunAndTerminate' mode
                        '*************************************************************************************************************************************
                        If _parent.RunAndTerminate = False Then
                            ' Abort ends the command through the owning collection's current
                            ' command, whereas Error goes through TerminateRunningCommand.
                            _parent.Parent.CurrentCommand.TerminateCommand()
                        End If
                End Select
            Else
                '*************************************************************************************************************************************
                'if no switch function has been defined, the transition simply results in a change of the state counter
                '*************************************************************************************************************************************
                _CurrentState = NewState
            End If
        ElseIf _IsActive = True And NewState = 0 Then
            '*************************************************************************************************************************************
            'if state 0 (Idle) is entered: hide the user form and call the switch function
            '*************************************************************************************************************************************
            If _parent.ActiveDialog IsNot Nothing Then
                _parent.DialogToTop(True)
                ' Re-enabled so the dialog can be shown again on the next run.
                ShowDialog = True
            End If

            ' The switch delegate hears about idle only when leaving a working step; entering idle
            ' from idle skips it.
            If _CurrentState > 0 Then
                If Not _DelSwitchFunction Is Nothing Then SwitchFuncResult = _DelSwitchFunction.Invoke(Me, NewState, ExtraPrompt)
                _CurrentState = 0
            End If
            ' Clearing both flags makes the next DoInit a full start-up and blocks transitions
            ' until then.
            _IsActive = False
            _IsInitialized = False
        End If
        ' Continue unless the switch delegate returned something else.
        Return SwitchFuncResult
    End Function

    ''' <summary>
    ''' Relies on the parent set by DoInit; the dialog is hidden before the delegate runs, and
    ''' transitions are ignored until reactivation.
    ''' </summary>
    Friend Sub DoDeactivateFunction()
        If _parent.ActiveDialog IsNot Nothing Then _parent.DialogToTop(True)
        If Not _DelDeactivateFunction Is Nothing Then _DelDeactivateFunction.Invoke(Me)
        _IsActive = False
    End Sub
    Friend Sub DoReactivateFunction()
        '*************************************************************************************************************************************
        'WARNING: when the ReactivateFunction is used to display a user message,
        'it must not call the DialogToTop method for reactivating the form
        'otherwise reactivation is repeated again and again
        '*************************************************************************************************************************************
        If _parent.ActiveDialog IsNot Nothing Then _parent.DialogToTop(False)
        ' The dialog is brought forward before the delegate runs; afterwards _IsActive lets
        ' transitions through again without rerunning DoInit.
        If Not _DelReactivateFunction Is Nothing Then _DelReactivateFunction.Invoke(Me)
        _IsActive = True
    End Sub
    ''' <summary>
    ''' Without a mouse delegate the function ends without a Return and yields the default
    ''' StateResult, Continue.
    ''' </summary>
    Friend Function DoStepMouseClick(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object) As StateResult
        ExtraPrompt = ""
        '*************************************************************************************************************************************
        'for mouse click events, the user prompt is reset and the result is passed directly to the calling commandinfo object
        '*************************************************************************************************************************************
        If Not _DelMouseClickFunction Is Nothing Then Return _DelMouseClickFunction.Invoke(Me, sButton, sShift, dX, dY, dZ, lKeyPointType, pGraphicDispatch)
    End Function
    Friend Function DoStepKeyPress(ByRef KeyAscii As Short) As StateResult
        '*************************************************************************************************************************************
        'for keyboard press events, the user prompt is reset and the result is passed directly to the calling commandinfo object
        '*************************************************************************************************************************************
        ExtraPrompt = ""
        ' KeyAscii is ByRef, so a delegate can change the key before it goes back to the caller;
        ' without a delegate Continue is returned.
        If Not _DelKeyPressFunction Is Nothing Then Return _DelKeyPressFunction.Invoke(Me, KeyAscii)
    End Function
    Private Sub FillStepList(ByVal EnumType As Type)
        ' Enum.GetNames sorts the names by underlying value, so position i holds the step with the
        ' i-th smallest value.
        _StepStates = System.Enum.GetNames(EnumType)
    End Sub

End Class
