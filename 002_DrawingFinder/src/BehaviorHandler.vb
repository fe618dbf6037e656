''' <summary>
''' Step state machine for one command. Step numbers are values of the behavior's StepStatesType
''' enum, and 0 means idle or abort.
''' </summary>
Friend Class BehaviorHandler

    Enum SwitchTransition
        Stay
        Abort
        [Next]
        Previous
        Jump
    End Enum

    Enum StateResult
        [Continue]
        OK = [Continue]
        Abort
        [Error]
        NotImplemented
    End Enum

    Private Enum DefaultCommandStepStates
        STEP_Idle
        STEP_Active
    End Enum

    Private _CurrentState As Integer = 0

    Private _StepType As Type
    Private _Parent As CommandHandler = Nothing
    Private _CmdDefinition As CommandDefinition = Nothing
    Private _ToolCmdBehavior As CommandBehavior = Nothing

    ''' <summary>
    ''' Enum.GetNames sorts names by value, so StepName(i) agrees with CurrentStepName only when the
    ''' enum values run from 0 without gaps.
    ''' </summary>
    Private _StepStates() As String

    Private _IsInitialized As Boolean = False
    Private _IsActive As Boolean = False

    Private _UserPrompt As String = ""
    Private _ExtraPrompt As String = ""

    Private Sub New()

    End Sub
    ''' <summary>
    ''' parent and parent.CmdDefinition must not be Nothing. A definition without a behavior falls
    ''' back to StandardCommandBehavior.
    ''' </summary>
    Friend Sub New(ByVal parent As CommandHandler)
        _Parent = parent
        _CmdDefinition = parent.CmdDefinition
        _ToolCmdBehavior = _CmdDefinition.Behavior

        'If not set, then create a default behavior
        If (_ToolCmdBehavior Is Nothing) Then
            _ToolCmdBehavior = New StandardCommandBehavior()
        End If

    End Sub
    Friend ReadOnly Property Parent() As CommandHandler
        Get
            Return _Parent
        End Get
    End Property
    Friend ReadOnly Property CmdDefinition() As CommandDefinition
        Get
            Return _CmdDefinition
        End Get
    End Property
    Friend ReadOnly Property ToolCommandBehavior() As CommandBehavior
        Get
            Return _ToolCmdBehavior
        End Get
    End Property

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

    ''' <summary>
    ''' Throws before DoInit has set _StepType. Returns Nothing for a value with no enum member.
    ''' </summary>
    Friend ReadOnly Property CurrentStepName() As String
        Get
            Return System.Enum.GetName(_StepType, _CurrentState)
        End Get
    End Property
    Friend ReadOnly Property StepName(ByVal StepIndex As Integer) As String
        Get
            ' _StepStates is Nothing until DoInit, so StepName and MaxStep must not be called
            ' earlier.
            If (StepIndex >= 0 And StepIndex < _StepStates.Count) Then
                Return _StepStates(StepIndex)
            Else
                Return ""
            End If
        End Get
    End Property


    Friend Property UserPrompt() As String
        Get
            If ExtraPrompt = "" Then
                Return _UserPrompt
            Else
                ' For example ExtraPrompt "Part:" and UserPrompt "select" give "Part: select".
                Return ExtraPrompt & " " & _UserPrompt
            End If
        End Get
        Set(ByVal Value As String)
            _UserPrompt = Value
        End Set
    End Property
    Friend Property ExtraPrompt() As String
        Get
            Return _ExtraPrompt
        End Get
        Set(ByVal Value As String)
            _ExtraPrompt = Value
        End Set
    End Property

    Friend ReadOnly Property MaxStep() As Integer
        Get
            Return _StepStates.Count
        End Get
    End Property

    Private _FormHiddenBySteps As Boolean = False
    'Whether the form has been hidden because the procedure steps have become to small
    'or because the form was moved off the screen (automatically hidden when the ESC key was pressed.
    Friend Property FormHiddenBySteps() As Boolean
        Get
            Return _FormHiddenBySteps
        End Get
        Set(ByVal Value As Boolean)
            _FormHiddenBySteps = Value
        End Set
    End Property

    ''' <summary>
    ''' Initializes only once until an abort resets the handler. Later calls only reactivate.
    ''' InitStep must move the state above 0, or the next call runs the initialization again.
    ''' </summary>
    Friend Sub DoInit()
        If Not _IsInitialized Then
            'Fill the default states from the enum
            _StepType = _ToolCmdBehavior.StepStatesType
            FillStepList(_StepType)
            FormHiddenBySteps = False
            _IsActive = True

            'Initialize the commandbehaviar
            If (_ToolCmdBehavior.InitStep(Me) = CommandHandler.CmdStartResult.Success) Then
                'If the first step = 0 then the command is not initialized
                '(Because a error occured in the initstep or or it is some sort of standard command
                If _CurrentState > 0 Then
                    _IsActive = True
                    _IsInitialized = True
                End If
            Else
                _CurrentState = 0
                _IsInitialized = False
                _IsActive = False
            End If
        Else
            _IsActive = True
        End If

    End Sub

    ''' <summary>
    ''' Next past the last step and Previous from step 1 both reach 0 and abort the command. Stay
    ''' calls SwitchFunction again for the current step.
    ''' </summary>
    Friend Function SwitchState(ByVal Transition As SwitchTransition, _
                                Optional ByVal NewState As Integer = 0) As StateResult

        Select Case Transition
            Case SwitchTransition.Abort
                SwitchState = DoTransition(0)
            Case SwitchTransition.Next
                SwitchState = DoTransition(_CurrentState + 1)
            Case SwitchTransition.Previous
                SwitchState = DoTransition(_CurrentState - 1)
            Case SwitchTransition.Jump
                SwitchState = DoTransition(NewState)
            Case SwitchTransition.Stay
                SwitchState = DoTransition(_CurrentState)
            Case Else
                'Error
                SwitchState = StateResult.Error
        End Select
    End Function

    Friend Sub ActivateDialog(ByVal DialogIndex As Integer)
        _Parent.ActivateDialog(DialogIndex, Not FormHiddenBySteps)
    End Sub

    Private Sub FillStepList(ByVal EnumType As Type)
        _StepStates = System.Enum.GetNames(EnumType)
    End Sub

    Private Function DoTransition(ByVal NewState As Integer) As StateResult
        DoTransition = StateResult.Continue
        'Restrict transitions outside the initialization state
        If (NewState >= _StepStates.Count) Then NewState = 0

        ' While inactive, every transition is ignored and returns Continue. A negative state, such
        ' as Previous from 0, matches neither branch below either.
        If (_IsActive = True) Then
            If (NewState > 0) Then
                Dim NewStateVar As Integer = 0
                'Don't enter an adition substep if we call the SwitchFunction
                'By pressing back
                DoTransition = _ToolCmdBehavior.SwitchFunction(Me, NewState, NewStateVar)
                ' The step advances even when SwitchFunction returns Error or Abort.
                _CurrentState = NewState

                'Has the command behavior returned a status of continue, and request a substate of another step. Then process this
                'In a loop, so yopu can enter multiple oarameters on one screen
                If (DoTransition = StateResult.Continue And (NewStateVar > 0)) Then
                    NewState = NewStateVar
                    DoTransition = _ToolCmdBehavior.SwitchFunction(Me, NewState, NewStateVar)
                    _CurrentState = NewState
                End If

                Select Case DoTransition
                    Case StateResult.Continue
                        'If the dialog is to be shown, then show it here, thereby activating an SEee step.
                        If (_CmdDefinition.DoDialog Or _CmdDefinition.DoCommandBar) Then
                            If (FormHiddenBySteps) Then
                                _Parent.FormSwitchDisplay(False)
                            Else
                                _Parent.FormSwitchDisplay(True)
                            End If
                        End If

                    Case StateResult.Error
                        If _CmdDefinition.DoDialog Then
                            _Parent.FormSwitchDisplay(False)
                            FormHiddenBySteps = False
                            'In case if an error and the command needs to be terminated
                            'make sure the behavior handler is also closed and reset
                        End If
                        ' Commands that run and terminate by themselves are not terminated here.
                        If Not _CmdDefinition.RunAndTerminate Then
                            _Parent.TerminateCommand()
                        End If

                    Case StateResult.Abort
                        If Not _CmdDefinition.RunAndTerminate Then
                            _Parent.TerminateCommand()
                        End If
                End Select
            ElseIf NewState = 0 Then
                'Abort state
                If _CmdDefinition.DoDialog Then
                    _Parent.FormSwitchDisplay(False)
                    FormHiddenBySteps = False
                End If

                ' SwitchFunction for step 0 runs only when leaving a real step. An abort from idle
                ' leaves DoTransition at Continue, so TerminateCommand is not called.
                If _CurrentState > 0 Then
                    'The IDLE state is allways executed
                    Dim StateVar As Integer = 0
                    DoTransition = _ToolCmdBehavior.SwitchFunction(Me, NewState, StateVar)
                    _CurrentState = 0
                End If

                _IsActive = False
                _IsInitialized = False

                If DoTransition = StateResult.Abort And Not _CmdDefinition.RunAndTerminate Then
                    _Parent.TerminateCommand()
                End If

            End If
        End If
    End Function

End Class
