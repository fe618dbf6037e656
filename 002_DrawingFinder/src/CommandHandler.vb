''' <summary>
''' this class is little different, because it is internally definition for command handling and does not pass to Solid Edge
''' </summary>
''' <remarks></remarks>
Partial Friend Class CommandHandler
#Region " Expose Common Variables of each Command "
    ''' <summary>
    ''' Copied from the definition in StartCommand and stays 0 before that.
    ''' </summary>
    Private _CommandID As Integer = 0                       'this is the index to the command definition
    Private _Parent As ToolCommands

    'hold my pointers for easy access
    Private _SEApp As SolidEdgeFramework_VALRETIA.Application
    Private _MyNLS As VALRETIA.Framework.Text.NLS
    Private _MyOptions As MyProgramOptions
    Private _CmdDefinition As CommandDefinition
    Private _BehaviorHnd As BehaviorHandler

    Private _SECommand As SolidEdgeFramework_VALRETIA.Command    'Solid Edge COM-Interop
    Private _SEMouse As SolidEdgeFramework_VALRETIA.Mouse


    ''' <summary>
    ''' A value of -1 means no dialog is active, and ActiveDialog then returns Nothing;
    ''' ActivateDialog sets it and RemoveAllDialogs resets it.
    ''' </summary>
    Private _ActiveDialogIndex As Integer = -1
    Private _Dialogs As List(Of DialogInformation)
#End Region

#Region "Startup - Shutdown - Interface to Origin"
    'Empty constructor, disable
    Private Sub New()

    End Sub

    Friend Sub New(ByVal parent As ToolCommands)
        ' Takes the application, NLS and options from the shared VALRETIATool members.
        Me.New(parent, VALRETIATool.SEApplication, VALRETIATool.ToolNls, VALRETIATool.ToolOptions)
    End Sub

    ''' <summary>
    ''' _CmdDefinition, _BehaviorHnd and _SECommand stay Nothing until StartCommand runs, so
    ''' TerminateCommand and the event handlers rely on StartCommand having been called first.
    ''' </summary>
    Friend Sub New(ByVal parent As ToolCommands, _
                   ByVal SEApp As SolidEdgeFramework_VALRETIA.Application, _
                   ByVal ToolNLS As VALRETIA.Framework.Text.NLS, _
                   ByVal ToolOptions As MyProgramOptions)
        _Parent = parent
        _Dialogs = New List(Of DialogInformation)

        'store the pointers
        _SEApp = SEApp
        _MyNLS = ToolNLS
        _MyOptions = ToolOptions
    End Sub

    Friend ReadOnly Property CommandID() As Integer
        Get
            Return _CommandID
        End Get
    End Property
    Friend ReadOnly Property Parent As ToolCommands
        Get
            Return _Parent
        End Get
    End Property
    Friend ReadOnly Property SEApplication() As SolidEdgeFramework_VALRETIA.Application
        Get
            Return _SEApp
        End Get
    End Property

    Friend ReadOnly Property ToolNls() As VALRETIA.Framework.Text.NLS
        Get
            Return _MyNLS
        End Get
    End Property

    Friend ReadOnly Property ToolOptions() As MyProgramOptions
        Get
            Return _MyOptions
        End Get
    End Property


    Friend ReadOnly Property CmdDefinition() As CommandDefinition
        Get
            Return _CmdDefinition
        End Get
    End Property
    Friend ReadOnly Property BehaviorHnd() As BehaviorHandler
        Get
            Return _BehaviorHnd
        End Get
    End Property
    Friend ReadOnly Property Dialogs() As List(Of DialogInformation)
        Get
            Return _Dialogs
        End Get
    End Property

    ''' <summary>
    ''' The index is not checked against the list here; ActivateDialog only stores indexes inside
    ''' the list, and RemoveAllDialogs sets -1 when it clears the list.
    ''' </summary>
    Friend ReadOnly Property ActiveDialog() As DialogInformation
        Get
            If _ActiveDialogIndex >= 0 Then
                Return _Dialogs(_ActiveDialogIndex)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Friend ReadOnly Property ActiveDialogIndex() As Integer
        Get
            Return _ActiveDialogIndex
        End Get
    End Property
    ''' <summary>
    ''' Always returns Nothing.
    ''' </summary>
    Friend ReadOnly Property CommandBar() As CommandBar
        Get
            Return Nothing
        End Get
    End Property


    Friend ReadOnly Property SEMouse() As SolidEdgeFramework_VALRETIA.Mouse
        Get
            Return _SEMouse
        End Get
    End Property

    Friend Property IsStarted() As Boolean = False
    Friend Property IsDeactivated() As Boolean = False


    ''' <summary>
    ''' The definition and a new BehaviorHandler are stored, and the user options are reread, before
    ''' the application is checked. A Nothing definition or a missing application returns False.
    ''' </summary>
    Friend Function StartCommand(ByVal CmdDefinition As CommandDefinition) As Boolean
        If CmdDefinition Is Nothing Then Return False
        'Initialise Command related variables
        _CommandID = CmdDefinition.CommandID
        _CmdDefinition = CmdDefinition
        _BehaviorHnd = New BehaviorHandler(Me)
        _MyOptions.ReadMyUserChanges()


        'check if SEApp is available
        If _SEApp Is Nothing Then
            Return False
        Else
            _IsDeactivated = False
            _IsStarted = True
            ' setup the tool command and start
            If (_CmdDefinition.DoDialog Or _CmdDefinition.DoCommandBar) Then
                ' The forms are built before the host command is created, and handlers are
                ' attached before Start is called; any exception in these steps makes the method
                ' return False.
                Try
                    CreateForms(_MyOptions)
                    _SECommand = _SEApp.CreateCommand(2)
                    AddAllHandlers(True, _CmdDefinition.DoMouseEvents, _CmdDefinition.DoKeyboardEvents)
                    DirectCast(_SECommand, SolidEdgeFramework_VALRETIA.DISECommand).Start()
                Catch ex As Exception

                    Return False
                End Try

            Else
                ' A plain command uses host command kind 1 when RunAndTerminate is True and kind 2
                ' otherwise; dialog and command-bar commands always use kind 2.
                If _CmdDefinition.RunAndTerminate Then
                    _SECommand = _SEApp.CreateCommand(1)
                Else
                    _SECommand = _SEApp.CreateCommand(2)
                End If
                AddAllHandlers(False, _CmdDefinition.DoMouseEvents, _CmdDefinition.DoKeyboardEvents)
                DirectCast(_SECommand, SolidEdgeFramework_VALRETIA.DISECommand).Start()
            End If
            Return True
        End If


    End Function
    ''' <summary>
    ''' The dialogs are removed first, which also passes their display info to SaveDialog. The
    ''' options are saved next, and setting Done on the host command comes last.
    ''' </summary>
    Friend Sub TerminateCommand()
        If _CmdDefinition.DoDialog Or CmdDefinition.DoCommandBar Then
            RemoveAllDialogs()
        End If

        _IsStarted = False
        _MyOptions.SaveMyUserChanges()
        DirectCast(_SECommand, SolidEdgeFramework_VALRETIA.DISECommand).Done = True

    End Sub

#End Region

#Region "Dialog handler"

    ''' <summary>
    ''' Does nothing while deactivated or when no dialog is active. Showing is skipped while the
    ''' behavior handler reports FormHiddenBySteps, but hiding always happens.
    ''' </summary>
    Friend Sub FormSwitchDisplay(ByVal Show As Boolean)
        If _IsDeactivated Then Return
        If _ActiveDialogIndex >= 0 Then
            If Show Then
                'always show, everything is taken care by the OS
                If Not _BehaviorHnd.FormHiddenBySteps Then ActiveDialog.Form.Show()
            Else
                'when not active always hide
                ActiveDialog.Form.Hide()
            End If
        End If
    End Sub

    ''' <summary>
    ''' An out-of-range index, such as 3 with two dialogs or -1, clears the active dialog instead of
    ''' throwing, and the previously shown form is not hidden.
    ''' </summary>
    Friend Sub ActivateDialog(ByVal DialogIndex As Integer, ByVal Show As Boolean)
        If DialogIndex >= 0 And DialogIndex < _Dialogs.Count Then
            _ActiveDialogIndex = DialogIndex
            FormSwitchDisplay(Show)
        Else
            _ActiveDialogIndex = -1
        End If

    End Sub
    ''' <summary>
    ''' remove and destroy all the dialogs, necessary to close the command
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub RemoveAllDialogs()
        ' Di counts only non-Nothing entries and is the index passed to SaveDialog; it still
        ' increases when the Try block fails for that entry.
        Dim Di As Integer = 0
        For Each DI2 In _Dialogs
            If DI2 IsNot Nothing Then
                Try
                    DI2.Form.Hide()
                    ' Each form's display info is saved only when some dialog is active, and not
                    ' only the active dialog's info.
                    If _ActiveDialogIndex >= 0 Then
                        Dim TmpDI As IDialog.DialogDisplayInformation = DirectCast(DI2.Form, IDialog).GetDialogInfo(Me)
                        BehaviorHnd.ToolCommandBehavior.SaveDialog(Me, Di, TmpDI)
                    End If

                    DI2.Form.Close()
                    DI2 = Nothing
                Catch ex As Exception
                End Try
                Di += 1
            End If
        Next

        ' The list is emptied and the index is reset after the loop, so ActiveDialog returns
        ' Nothing afterward.
        _Dialogs.Clear()
        _ActiveDialogIndex = -1
    End Sub

    ''' <summary>
    ''' Each type needs a constructor without parameters for Activator.CreateInstance. An exception
    ''' while creating or initialising one dialog is caught, and the loop goes on with the next
    ''' type.
    ''' </summary>
    Private Sub CreateForms(ByVal TOptions As MyProgramOptions)
        'Create the dialogUI
        If CmdDefinition.DoDialog Or CmdDefinition.DoCommandBar Then
            'initialise all dialogs
            For I As Integer = 0 To CmdDefinition.DialogTypes.Count - 1
                Dim DType As Type = CmdDefinition.DialogTypes(I)

                'create a structure to keep info on dialog
                Dim DI As New DialogInformation(DType)

                'create and initialise the dialog, add it in list
                Try
                    DI.Form = DirectCast(Activator.CreateInstance(DType), System.Windows.Forms.Form)
                    ' The dialog is added to the list before InitDialog, so the behavior can reach
                    ' it through Dialogs at index I; SetDialogInfo then hands the form its own
                    ' info object.
                    Dialogs.Add(DI)
                    BehaviorHnd.ToolCommandBehavior.InitDialog(Me, I)
                    DirectCast(DI.Form, IDialog).SetDialogInfo(Me, DI)
                Catch ex As Exception

                End Try

            Next
        End If
    End Sub

#End Region

#Region "Event procedures"

    ''' <summary>
    ''' Setting TopMost to True and then back to False brings the form to the front without leaving
    ''' it always on top. This applies only to a visible floating dialog that has not opted out, and
    ''' only while the host window is active.
    ''' </summary>
    Private Sub FormToTop()
        'force toplevel, but only if SE has focus (idle gives always focus)
        If ActiveDialogIndex >= 0 Then
            If ActiveDialog.DialogFloating And Not ActiveDialog.DisableFormToTop Then
                If ActiveDialog.Form.Visible Then
                    If WindowsFormHelper.IsActiveWindow(_SEApp) Then
                        ActiveDialog.Form.TopMost = True
                        ActiveDialog.Form.TopMost = False
                    End If
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' When RunAndTerminate is True, every activation initialises the behavior. Otherwise the first
    ''' activation initialises it and ends the command at once if the behavior did not become
    ''' active. An activation after a deactivation shows the form again and calls
    ''' ReactivateEventFunction instead of initialising again. Any exception is shown in a message
    ''' box.
    ''' </summary>
    Private Sub CmdActivateHandler()
        Try
            'reset postaction and status bar, a new command can change anything
            ToolBase.ToolPostActionInfo.ActivateActions()
            ToolBase.SetStatusBar(_SEApp, "")

            'send this to the tool command to get my custom behavior
            If _CmdDefinition.RunAndTerminate Then
                _BehaviorHnd.DoInit()
            Else
                If Not _IsDeactivated Then
                    _BehaviorHnd.DoInit()
                    If Not _BehaviorHnd.IsActive Then DirectCast(_SECommand, SolidEdgeFramework_VALRETIA.DISECommand).Done = True
                Else
                    _IsDeactivated = False
                    FormSwitchDisplay(True)
                    _BehaviorHnd.ToolCommandBehavior.ReactivateEventFunction(_BehaviorHnd)
                End If
            End If
            _IsDeactivated = False
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The form is hidden before the flag is set, because FormSwitchDisplay returns early once
    ''' _IsDeactivated is True.
    ''' </summary>
    Private Sub CmdDeactivateHandler()
        'hide the active dialog
        FormSwitchDisplay(False)
        _BehaviorHnd.ToolCommandBehavior.DeactivateEventFunction(_BehaviorHnd)
        _IsDeactivated = True
    End Sub

    ''' <summary>
    ''' The state machine is aborted first. The dialogs are then removed, the status bar is cleared,
    ''' and the handlers are detached with the same flags StartCommand used to attach them. Errors
    ''' during this cleanup are ignored, and the options are still saved.
    ''' </summary>
    Private Sub CmdTerminateHandler()
        'end of step machine (ui is automatically disabled)
        _BehaviorHnd.SwitchState(BehaviorHandler.SwitchTransition.Abort, 0)

        'remove the form to release all associations
        Try
            If _CmdDefinition.DoDialog Or _CmdDefinition.DoCommandBar Then
                RemoveAllDialogs()
            End If
            ' reset postaction and status bar, a new command can change anything in the meantime
            ToolBase.SetStatusBar(_SEApp, "")
            RemoveAllHandlers(_CmdDefinition.DoDialog Or _CmdDefinition.DoCommandBar, _CmdDefinition.DoMouseEvents, _CmdDefinition.DoKeyboardEvents)
        Catch ex As Exception
        End Try

        _MyOptions.SaveMyUserChanges()

        _IsDeactivated = False
        _IsStarted = False
    End Sub

    Private Sub CmdIdleHandler(ByVal lCount As Integer, ByRef pbMore As Boolean)
        If IsDeactivated Then Return
        ' Because the two flags exclude each other, a dialog that is not floating passes both
        ' checks and is left untouched on idle.
        If CmdDefinition.DoDialog AndAlso ActiveDialog.DialogFloating Then
            If _SEApp.WindowState = SolidEdgeFramework_VALRETIA.SeWindowState.seWindowStateMinimize Then
                FormSwitchDisplay(False)
                Return
            End If
            FormSwitchDisplay(True)
            FormToTop()
            Return
        End If
        ' A command bar hidden here is shown again once the host leaves WindowState 1.
        If CmdDefinition.DoCommandBar Then
            ' On every idle call while the host is not minimized, the form is shown and raised
            ' again.
            If _SEApp.WindowState = SolidEdgeFramework_VALRETIA.SeWindowState.seWindowStateMinimize Then
                FormSwitchDisplay(False)
                Return
            End If
            FormSwitchDisplay(True)
            FormToTop()
        End If

    End Sub

    ''' <summary>
    ''' OK does nothing, NotImplemented shows a message, and any other result ends the command by
    ''' setting Done.
    ''' </summary>
    Private Sub CmdKeyPressHandler(ByRef KeyAscii As Short)
        Select Case _BehaviorHnd.ToolCommandBehavior.KeyPressFunction(_BehaviorHnd, KeyAscii)
            Case BehaviorHandler.StateResult.OK
                REM nothing to do
            Case BehaviorHandler.StateResult.NotImplemented
                MsgBox("this key press is no implemented")
            Case Else
                DirectCast(_SECommand, SolidEdgeFramework_VALRETIA.DISECommand).Done = True
        End Select

    End Sub

    ''' <summary>
    ''' The window argument is not forwarded to the behavior. Results are handled as for key
    ''' presses: any result other than OK or NotImplemented ends the command.
    ''' </summary>
    Private Sub MouseClickHandler(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal pWindowDispatch As Object, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object)
        Select Case _BehaviorHnd.ToolCommandBehavior.MouseClickFunction(_BehaviorHnd, sButton, sShift, dX, dY, dZ, lKeyPointType, pGraphicDispatch)
            Case BehaviorHandler.StateResult.OK
                REM nothing to do
            Case BehaviorHandler.StateResult.NotImplemented
                MsgBox("this mouse click is no implemented")
            Case Else
                DirectCast(_SECommand, SolidEdgeFramework_VALRETIA.DISECommand).Done = True
        End Select


    End Sub

#End Region


    ''' <summary>
    ''' Pairs the dialog's type with the form created from it, on top of the inherited display
    ''' information. CreateForms passes it to the form through SetDialogInfo.
    ''' </summary>
    Friend Class DialogInformation
        Inherits IDialog.DialogDisplayInformation

        Friend Sub New(ByVal DialogType As Type)
            _DType = DialogType
        End Sub

        Private _DType As Type

        Private _Form As System.Windows.Forms.Form
        Public ReadOnly Property DialogType As Type
            Get
                Return _DType
            End Get
        End Property

        Public Property Form As System.Windows.Forms.Form
            Get
                Return _Form
            End Get
            Set(ByVal value As System.Windows.Forms.Form)
                _Form = value
            End Set
        End Property
    End Class
End Class
