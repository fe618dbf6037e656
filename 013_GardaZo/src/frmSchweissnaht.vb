' Runs an interactive command that adds weld beads to the active draft document, with this form as
' its options panel. The mouse of the command passed in through SECmd raises the click and move
' events that drive a shared step machine held in gState. A click selects an object and, if the
' partial option is checked, two more clicks mark the start and end of a section. Mouse moves then
' set a direction, and a final click draws the bead. SEAppl must be set before the form loads or
' becomes visible, because Load, VisibleChanged and every click handler pass _Appl on or read its
' active document.
Option Strict Off
Option Explicit On
Public Class frmSchweissnaht
	Inherits System.Windows.Forms.Form
    '************************************************************
    ' Beschreibung       : Anwendung zum Erzeugen von Schweißlinien
    '================================================================
    ' Namen des Moduls   :
    ' frmSchweissnaht
	' frmSchweissnaht.frm
    '================================================================
	'
	
	Private _Appl As SolidEdgeFramework_VALRETIA.Application
	
	Private _Command As SolidEdgeFramework_VALRETIA.Command
	
	Private WithEvents _Mouse As SolidEdgeFramework_VALRETIA.Mouse

    ''' <summary>
    ''' The first bead is drawn without calling BeginUndoTransaction; every later bead opens one
    ''' first, named after the form caption.
    ''' </summary>
    Private _IsFirstBead As Boolean = True
	
	Public Property SEAppl() As SolidEdgeFramework_VALRETIA.Application
		Get
			SEAppl = _Appl
		End Get
		Set(ByVal Value As SolidEdgeFramework_VALRETIA.Application)
			_Appl = Value
		End Set
	End Property
	
	Public Property SECmd() As SolidEdgeFramework_VALRETIA.Command
		Get
			SECmd = _Command
		End Get
		Set(ByVal Value As SolidEdgeFramework_VALRETIA.Command)
			' Passing Nothing clears only the command; the mouse wired by an earlier call stays in
			' _Mouse.
			If Value Is Nothing Then
				_Command = Nothing
				
			Else
				_Command = Value
				' The mouse comes from the command itself, so the handlers below fire only after
				' SECmd is set; move and drag events are switched off at this point.
				_Mouse = CType(_Command, SolidEdgeFramework_VALRETIA.DISECommand).Mouse
				CType(_Mouse, SolidEdgeFramework_VALRETIA.DISEMouse).EnabledMove = False
				CType(_Mouse, SolidEdgeFramework_VALRETIA.DISEMouse).EnabledDrag = False
				CType(_Mouse, SolidEdgeFramework_VALRETIA.DISEMouse).WindowTypes = 1
				CType(_Mouse, SolidEdgeFramework_VALRETIA.DISEMouse).LocateMode = 2
			End If
		End Set
	End Property
	
	Private Sub frmSchweissraupe_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		Dim strSizeVal As String = ""
		Dim strErrVal As String = ""
		
		Dim errValue As Integer
		
		' Only the caption lookup is checked: if errValue is above zero, the English default is
		' used, while the two checkbox texts are taken as returned.
		Me.Text = gCmdNLS.GetNLString("Cmd1.CmdText", errValue)
		If errValue > 0 Then Me.Text = "Welding Beads 2D"
		
		chkHidden.Checked = DoHidden
		chkSectionMode.Checked = DoPartial
		
		chkHidden.Text = gCmdNLS.GetNLString("Cmd1.CheckBoxMasked", errValue)
		chkSectionMode.Text = gCmdNLS.GetNLString("Cmd1.CheckBoxSubarea", errValue)
		
		' The saved bead size is validated and formatted by TestBeadSize; if it reports error
		' text, the default "5" goes through the same formatting instead.
		TestBeadSize(ConfUser.Config.BeadSize.ToString(), strSizeVal, strErrVal)
		If strErrVal = "" Then
			txtSize.Text = strSizeVal
		Else
			TestBeadSize("5", strSizeVal, strErrVal)
			txtSize.Text = strSizeVal
		End If

		SetFormMode(Me, _Appl, False, ConfUser.Config.Floating, ConfUser.Config.PositionLeft, ConfUser.Config.PositionTop)
		
	End Sub
	
	Private Sub frmSchweissnaht_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Position and settings are saved before the mouse is released and the command ended; the
        ' Try lets closing go on even if _Command is Nothing or setting Done fails.
        GetCurrentLocation(Me, ConfUser.Config.Floating, ConfUser.Config.PositionLeft, ConfUser.Config.PositionTop)

        ConfUser.SaveMyUserChanges()

		ReleaseCOM(_Mouse)
		Try 
			CType(_Command, SolidEdgeFramework_VALRETIA.DISECommand).Done = True
		Catch ex As Exception
		End Try

        _Appl = Nothing
		
	End Sub
	
	Private Sub frmSchweissnaht_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
		
		If Me.Visible = True Then
			SetState(_Appl, _Mouse, Me)
		Else
			' While hidden, drag and move stay off and the locate filter is cleared; becoming
			' visible again lets SetState restore the state for the current step.
			CType(_Mouse, SolidEdgeFramework_VALRETIA.DISEMouse).EnabledDrag = False
			CType(_Mouse, SolidEdgeFramework_VALRETIA.DISEMouse).EnabledMove = False
			CType(_Mouse, SolidEdgeFramework_VALRETIA.DISEMouse).ClearLocateFilter()
		End If
		
	End Sub
	
	Private Sub txtSize_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtSize.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		
		' Enter (13) or Tab (9) moves focus to the hidden-lines checkbox, which raises
		' txtSize.Leave and so validates the entry.
		If KeyCode = 13 Or KeyCode = 9 Then
			Me.chkHidden.Focus()
			KeyCode = 0
		End If
		
	End Sub
	
	Private Sub txtSize_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSize.Leave

        Dim dBeadSize As Double
        Dim strSizeVal As String = ""
        Dim strErrVal As String = ""

        dBeadSize = TestBeadSize(txtSize.Text, strSizeVal, strErrVal)
        ' An invalid entry shows the message and keeps focus in the box, leaving the stored size
        ' unchanged.
        If strErrVal <> "" Then
            MsgBox(strErrVal, , Me.Text)
            Me.txtSize.Focus()
        Else
            ConfUser.Config.BeadSize = dBeadSize
            ' The global size is the entered value divided by 1000 and multiplied by the square
            ' root of 2, for example 5 gives 0.005 × 1.41421 ≈ 0.00707.
            gdBeadSize = (ConfUser.Config.BeadSize / 1000) * Math.Sqrt(2)
            txtSize.Text = strSizeVal
        End If

	End Sub
	
	Private Sub Mouse_MouseClick(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal pWindowDispatch As Object, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object) Handles _Mouse.MouseClick
		
		' The right button (2) cancels whatever step is under way, removes highlighting and goes
		' back to object selection.
		If sButton = 2 Then
			gState = CommandStep.STEP_START
            DeleteHighlight()
			SetState(_Appl, _Mouse, Me)
			Exit Sub
		End If
		
		' From here on, errors in a step do not stop the handler, so execution still reaches
		' Err.Clear and the final SetState.
		On Error Resume Next
		
		Select Case gState
			
			Case CommandStep.STEP_START
				' A click on empty space during selection does nothing; a failed selection clears
				' highlighting and leaves the handler early, skipping the final SetState.
				If Not pGraphicDispatch Is Nothing Then
                    If Not GetSelectedObject(CType(_Appl.ActiveDocument, SolidEdgeDraft_VALRETIA.DraftDocument), pGraphicDispatch, Me.Text) Then
						DeleteHighlight()
						Exit Sub
					End If
					' The checkbox states are copied into the globals at selection time, so
					' changes made later apply only to the next selection.
					DoHidden = chkHidden.CheckState = System.Windows.Forms.CheckState.Checked
					DoPartial = chkSectionMode.CheckState = System.Windows.Forms.CheckState.Checked
					If DoPartial Then
						gState = CommandStep.STEP_SECTION_START
					Else
						gState = CommandStep.STEP_DIRECTION
					End If
				End If
				
			Case CommandStep.STEP_SECTION_START
				ShowSectionStart(gSelectedObjectType, CType(_Appl.ActiveDocument, SolidEdgeDraft_VALRETIA.DraftDocument), dX, dY, Me.Text)
				gState = CommandStep.STEP_SECTION_END
				
			Case CommandStep.STEP_SECTION_END
                ShowSectionEnd(gSelectedObjectType, CType(_Appl.ActiveDocument, SolidEdgeDraft_VALRETIA.DraftDocument), dX, dY, Me.Text)
                UpdateHighlight(_Appl, Nothing)
				gState = CommandStep.STEP_DIRECTION
				
			Case CommandStep.STEP_DIRECTION

                gState = CommandStep.STEP_GENERATE
                DeleteHighlight()
					
				'Change the Command Step so that the cursor becomes the Waiting cursor
                SetState(_Appl, _Mouse, Me)
                If Not _IsFirstBead Then
                    CType(_Command, SolidEdgeFramework_VALRETIA.ISECommandEx).BeginUndoTransaction(Me.Text)
                End If
                ' The step is set back to STEP_START only after DrawBead, so the next left click
                ' starts a new bead.
                DrawBead(CType(_Appl.ActiveDocument, SolidEdgeDraft_VALRETIA.DraftDocument), Me.Text)

                _IsFirstBead = False
                gState = CommandStep.STEP_START
				
		End Select
		
		Err.Clear()
        SetState(_Appl, _Mouse, Me)
	End Sub
	
	Private Sub Mouse_MouseMove(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal pWindowDispatch As Object, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object) Handles _Mouse.MouseMove
		
		' Only during the direction step does each mouse move pass the cursor position to
		' UpdateDirection; moves in other steps are ignored.
		If gState = CommandStep.STEP_DIRECTION Then UpdateDirection(CType(_Appl.ActiveDocument, SolidEdgeDraft_VALRETIA.DraftDocument), dX, dY, Me.Text)
		
	End Sub
End Class
