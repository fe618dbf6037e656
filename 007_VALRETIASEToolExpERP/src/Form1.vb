' Dialog for the export command: on load it takes localized title and button texts, lets the
' owning ToolCommands place it using the stored position and floating flag, and shows the active
' draft document's name. OK and Cancel both store the current position back into the private
' configuration, hide the form and terminate the running command.
Imports VALRETIA.SETool
Public Class Form1

    Private _MyTCommandInfo As CommandInfo
    ''' <summary>
    ''' True only between a finished Load and a click on OK or Cancel.
    ''' </summary>
    Private _FormDataLoaded As Boolean = False

    Private DftDoc As SolidEdgeDraft_VALRETIA.DraftDocument

    Public Sub New()
        InitializeComponent()
        AddHandler Me.VisibleChanged, AddressOf Form1_VisibleChanged
    End Sub

    Friend Property MyTCommandInfo() As CommandInfo
        Get
            Return _MyTCommandInfo
        End Get
        Set(ByVal value As CommandInfo)
            _MyTCommandInfo = value
        End Set
    End Property

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        _FormDataLoaded = False
        With MyTCommandInfo.Parent
            .GetCurrentLocation(Me, MyTCommandInfo.DialogFloating, VALRETIATool.MyOptions.PrivateConfig.ToolForm1Left, VALRETIATool.MyOptions.PrivateConfig.ToolForm1Top)
        End With
        Me.Hide()
        ' OK and Cancel do the same thing; neither reads the form's data before terminating the
        ' command.
        MyTCommandInfo.Parent.TerminateRunningCommand()
    End Sub
    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        _FormDataLoaded = False
        With MyTCommandInfo.Parent
            .GetCurrentLocation(Me, MyTCommandInfo.DialogFloating, VALRETIATool.MyOptions.PrivateConfig.ToolForm1Left, VALRETIATool.MyOptions.PrivateConfig.ToolForm1Top)
        End With
        Me.Hide()
        MyTCommandInfo.Parent.TerminateRunningCommand()
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim NL As Integer
        Me.Text = VALRETIATool.MyNls.GetNLString("Cmd1.CmdText", NL)
        ' A nonzero NL from the lookup makes the fixed English title replace the looked-up text.
        If NL > 0 Then Me.Text = "Export ERP"
        InitForm()
        With MyTCommandInfo.Parent
            .SetFormMode(Me, VALRETIATool.SEApplication, False, MyTCommandInfo.DialogFloating, VALRETIATool.MyOptions.PrivateConfig.ToolForm1Left, VALRETIATool.MyOptions.PrivateConfig.ToolForm1Top)
        End With
        FillFormInfo()
        ' Set last, once the texts, placement and document name are in place.
        _FormDataLoaded = True
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        With MyTCommandInfo.Parent
            ' Closing the form also writes its position into the same configuration fields that
            ' SetFormMode reads on load.
            .GetCurrentLocation(Me, MyTCommandInfo.DialogFloating, VALRETIATool.MyOptions.PrivateConfig.ToolForm1Left, VALRETIATool.MyOptions.PrivateConfig.ToolForm1Top)
        End With
    End Sub

    Private Sub InitForm()
        Dim NL As Integer
        BtnOK.Text = VALRETIATool.MyNls.GetNLString("Form1.ButtonOK", NL)
        BtnCancel.Text = VALRETIATool.MyNls.GetNLString("Form1.ButtonAbort", NL)
    End Sub

    Private Sub FillFormInfo()
        ' Only a draft document fills the text box; for any other document type it keeps its
        ' previous text.
        If VALRETIATool.SEApplication.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igDraftDocument Then
            DftDoc = CType(VALRETIATool.SEApplication.ActiveDocument, SolidEdgeDraft_VALRETIA.DraftDocument)
            Me.TextBox.Text = DftDoc.Name
        End If
    End Sub

    Private Sub Mouse_MouseClick(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal pWindowDispatch As Object, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object)

    End Sub

End Class
