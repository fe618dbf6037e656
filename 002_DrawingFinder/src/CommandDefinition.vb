' Holds the settings of one command: its numeric ID, a section name derived from it, whether it
' shows a dialog or a command bar, which mouse and keyboard events it handles, and which form
' types to create. CommandHandler.StartCommand reads these settings to choose the host command
' kind, build the forms and attach the event handlers.
Imports SolidEdgeFramework_VALRETIA

Friend Class CommandDefinition
    Inherits ToolInterfaceInfo
    'define commands

    Private _CommandID As Integer = 0                       'derives also the NLS section
    Private Const CMD_NLS_FORMAT As String = "Cmd{0}"       'format to compose the NLS section
    Private _CommandNLSSection As String

    Private _DoDialog As Boolean = False                   'is the command a dialog
    Private _DoCommandBar As Boolean = False                   'is the command a command bar
    Private _Behavior As CommandBehavior                    'my behavior object

    Friend Sub New(ByVal id As Integer)
        _CommandID = id
        ' The section number is one above the ID, so ID 0 gives "Cmd1" and ID 4 gives "Cmd5".
        _CommandNLSSection = String.Format(CMD_NLS_FORMAT, _CommandID + 1)

    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("Command {0} ({1})", _CommandID, Me.CommandText)
    End Function

    Friend ReadOnly Property CommandID() As Integer
        Get
            Return _CommandID
        End Get
    End Property

    Friend ReadOnly Property CommandNLSSection() As String
        Get
            Return _CommandNLSSection
        End Get
    End Property

    Friend Property Behavior() As CommandBehavior
        Get
            Return _Behavior
        End Get
        Set(ByVal value As CommandBehavior)
            _Behavior = value
        End Set
    End Property

    'is the command running continuously
    Friend Property RunAndTerminate() As Boolean = True

    'mouse event handler
    Friend Property DoMouseEvents() As Boolean = False

    'keyboard event handler
    Friend Property DoKeyboardEvents() As Boolean = False

    ''' <summary>
    ''' Dialog and command bar exclude each other: setting this True clears DoDialog, while setting
    ''' it False leaves DoDialog as it is.
    ''' </summary>
    Friend Property DoCommandBar() As Boolean
        Get
            Return _DoCommandBar
        End Get
        Set(ByVal value As Boolean)
            If value Then
                _DoDialog = False
            End If
            _DoCommandBar = value
        End Set
    End Property
    ''' <summary>
    ''' Setting this True clears DoCommandBar, so both flags are never True together.
    ''' </summary>
    Friend Property DoDialog() As Boolean
        Get
            Return _DoDialog
        End Get
        Set(ByVal value As Boolean)
            If value Then
                _DoCommandBar = False
            End If
            _DoDialog = value
        End Set
    End Property

    ''' <summary>
    ''' CommandHandler.CreateForms creates one form from each type, in list order, and casts it to
    ''' Form and IDialog.
    ''' </summary>
    Friend Property DialogTypes As New List(Of Type)

End Class
