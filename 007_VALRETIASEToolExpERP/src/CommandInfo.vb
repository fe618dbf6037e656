''' <summary>
''' Holds one command's runtime data: its ID, owning ToolCommands, step controller, the forms it may
''' show and which one is active. The step controller calls back into DialogToTop and reads
''' RunAndTerminate to decide whether the dialog is shown or hidden and whether a failing step
''' terminates the command.
''' </summary>
Class CommandInfo
    Inherits ToolInterfaceInfo

    Private _CommandID As Integer = 0
    Private _ActiveDialog As Windows.Forms.Form = Nothing

    Private _Parent As ToolCommands
    Private _ToolSteps As CmdStepController
    ''' <summary>
    ''' True by default; while True, Error and Abort results from a step do not terminate the
    ''' command.
    ''' </summary>
    Private _RunAndTerminate As Boolean = True
    Private _DoMouseEvents As Boolean = False
    Private _DoKeyboardEvents As Boolean = False
    Private _Dialogs As New System.Collections.Generic.List(Of Windows.Forms.Form)
    Private _DialogFloating As Boolean = False

    Friend Sub New(ByVal id As Integer, ByVal parent As ToolCommands)
        _CommandID = id
        _Parent = parent
    End Sub

    Friend ReadOnly Property CommandID() As Integer
        Get
            Return _CommandID
        End Get
    End Property
    Friend ReadOnly Property Parent() As ToolCommands
        Get
            Return _Parent
        End Get
    End Property
    Friend Property ToolSteps() As CmdStepController
        Get
            Return _ToolSteps
        End Get
        Set(ByVal value As CmdStepController)
            _ToolSteps = value
        End Set
    End Property
    Friend Property RunAndTerminate() As Boolean
        Get
            Return _RunAndTerminate
        End Get
        Set(ByVal bolValue As Boolean)
            _RunAndTerminate = bolValue
        End Set
    End Property
    Friend Property DoMouseEvents() As Boolean
        Get
            Return _DoMouseEvents
        End Get
        Set(ByVal bolValue As Boolean)
            _DoMouseEvents = bolValue
        End Set
    End Property
    Friend Property DoKeyboardEvents() As Boolean
        Get
            Return _DoKeyboardEvents
        End Get
        Set(ByVal bolValue As Boolean)
            _DoKeyboardEvents = bolValue
        End Set
    End Property
    Friend Property Dialogs() As System.Collections.Generic.List(Of Windows.Forms.Form)
        Get
            Return _Dialogs
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of Windows.Forms.Form))
            _Dialogs = value
        End Set
    End Property
    Friend ReadOnly Property HasDialog() As Boolean
        Get
            Return (_Dialogs.Count > 0)
        End Get
    End Property
    ''' <summary>
    ''' Declared without a type, so it returns Object; the shown callers only compare it with
    ''' Nothing.
    ''' </summary>
    Friend ReadOnly Property ActiveDialog()
        Get
            Return _ActiveDialog
        End Get
    End Property
    Friend Property DialogFloating() As Boolean
        Get
            Return _DialogFloating
        End Get
        Set(ByVal bolValue As Boolean)
            _DialogFloating = bolValue
        End Set
    End Property

    ''' <summary>
    ''' Selects which listed form the command shows; an index outside the list clears the selection,
    ''' so later DialogToTop calls do nothing.
    ''' </summary>
    Friend Sub ActivateDialog(ByVal DialogIndex As Integer)
        If DialogIndex >= 0 And DialogIndex < _Dialogs.Count Then
            _ActiveDialog = _Dialogs.Item(DialogIndex)
        Else
            _ActiveDialog = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Hides the active form but leaves it in Dialogs, so ActivateDialog can select it again.
    ''' </summary>
    Friend Sub RemoveDialog()
        If _ActiveDialog IsNot Nothing Then _ActiveDialog.Hide()
        _ActiveDialog = Nothing
    End Sub
    ''' <summary>
    ''' A show request needs ToolSteps to be set, because it reads ToolSteps.ShowDialog; when that
    ''' flag is False, the request hides the form instead of showing it.
    ''' </summary>
    Public Sub DialogToTop(ByVal Hide As Boolean)
        If _ActiveDialog IsNot Nothing Then
            If Hide = True Then
                _ActiveDialog.Hide()
            Else
                If ToolSteps.ShowDialog = True Then
                    _ActiveDialog.Show()
                    If _DialogFloating = True Then
                        ' Switching TopMost on and straight off brings a floating form in front of
                        ' other windows without keeping it on top.
                        _ActiveDialog.TopMost = True
                        _ActiveDialog.TopMost = False
                    End If
                Else
                    _ActiveDialog.Hide()
                End If
            End If
        End If
    End Sub

End Class
