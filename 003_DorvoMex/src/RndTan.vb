' Runs an interactive command in which the user picks two different lines, after which SE_Draw
' draws tangents between them, as a state machine kept in the module-level gnState. The host calls
' InitCommand to start or resume, DoMouseClick for each click, and DeactivateCommand or
' TerminateCommand to suspend or end the command. After state changes SetState updates the
' status-bar prompt and the mouse locate settings. The selected lines, highlighting and drawing
' environment live in SE_Draw, which this module steps through selection, drawing and release.
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports System
Imports System.Math
Imports VALRETIA.Framework.Math

Module RndTan

    Private Const Pi As Double = 3.14159265358979
    ''' <summary>
    ''' DeactivateCommand sets this flag; TerminateCommand clears it, as does InitCommand on a fresh
    ''' start. While it is True, InitCommand restarts the selection at the first line.
    ''' </summary>
    Private IsDeactivated As Boolean = False 'Kennzeichnet, ob Deaktivieren

    Public Enum MouseLocateModeConstants
        LocateOff = 0
        LocateSimple = 1        'imDISEMouseLocateSimple
        LocateQuickPick = 2     'imDISEMouseLocateQuickPick
    End Enum

    ''' <summary>
    ''' gnState begins at STEP_START as the field default. InitCommand moves it to STEP_FIRST_LINE,
    ''' and clicks then alternate between the two line steps.
    ''' </summary>
    Public Enum CommandStep As Short
        STEP_START = 0
        STEP_FIRST_LINE = 1
        STEP_SECOND_LINE = 2
    End Enum

    'States verwaltung
    Public gnState As CommandStep
    ' Nlshandler
    Public gCmdNLS As VALRETIA.Framework.Text.NLS
    Public gsLocalToolName As String

    Public Sub InitCommand(ByRef oAppl As SolidEdgeFramework_VALRETIA.Application, ByRef oMouse As SolidEdgeFramework_VALRETIA.Mouse)
        ' Only a fresh start, with the state still 0, clears the flag; a resumed command keeps its
        ' current step.
        If (gnState = 0) Then
            IsDeactivated = False
            gnState = CommandStep.STEP_FIRST_LINE
        End If

        'initialisert ApplicationVariablen SEApplikation und if avtive set Views
        SE_Draw.InitEnvironment(oAppl)

        ' After a deactivation the user must pick the first line again, even if one had been
        ' chosen before.
        If IsDeactivated Then
            gnState = CommandStep.STEP_FIRST_LINE
        End If

        SetState(oAppl, oMouse)

    End Sub

    ''' <summary>
    ''' Keeps gnState and the selected lines, stopping only the highlight and restoring the
    ''' environment; the flag makes the next InitCommand restart the selection.
    ''' </summary>
    Public Sub DeactivateCommand(ByRef oAppl As SolidEdgeFramework_VALRETIA.Application, ByRef oMouse As SolidEdgeFramework_VALRETIA.Mouse)
        SE_Draw.StopHighlight()
        IsDeactivated = True
        SE_Draw.RestoreEnvironment(oAppl)
    End Sub

    ''' <summary>
    ''' Unlike deactivation, this also releases the held objects, so the command cannot be resumed.
    ''' </summary>
    Public Sub TerminateCommand(ByRef oAppl As SolidEdgeFramework_VALRETIA.Application, ByRef oMouse As SolidEdgeFramework_VALRETIA.Mouse)
        SE_Draw.StopHighlight()
        IsDeactivated = False
        SE_Draw.RestoreEnvironment(oAppl)
        SE_Draw.ReleaseSEObjects()
    End Sub

    Public Sub DoMouseClick(ByRef oAppl As SolidEdgeFramework_VALRETIA.Application, ByRef oMouse As SolidEdgeFramework_VALRETIA.Mouse, ByVal sButton As Short, ByVal sShift As Short, ByVal lKeyPointType As Integer, ByRef oGraphic As Object)
        Dim bOK As Boolean, lMessage As Integer
        'lKeyPointtype wird nicht benötigt!!
        '
        'Abbrechen bei rechtem Mausklick
        If (sButton = 2) Then
            ' The right button (2) cancels: both selections are dropped and the command returns to
            ' the first-line step.
            gnState = CommandStep.STEP_FIRST_LINE
            SE_Draw.ReleaseSELine1()
            SE_Draw.ReleaseSELine2()
            SetState(oAppl, oMouse)
            Exit Sub
        End If

        Try
            Select Case gnState
                Case CommandStep.STEP_FIRST_LINE
                    If (Not oGraphic Is Nothing) Then
                        ' GetSelectedObject gets the current step so that it fills the right line
                        ' slot; on failure the sub returns without calling SetState, and the step
                        ' does not change.
                        If Not SE_Draw.GetSelectedObject(oGraphic, gnState) Then Exit Sub
                        gnState = CommandStep.STEP_SECOND_LINE
                    End If
                Case CommandStep.STEP_SECOND_LINE
                    If (Not oGraphic Is Nothing) Then
                        'AuswahlObjekt holen, Den Status erfagt die Methode selbst !!
                        If Not SE_Draw.GetSelectedObject(oGraphic, gnState) Then Exit Sub
                        ' Picking the same line twice is detected by name; only the second pick is
                        ' dropped, so the command stays in the second-line step.
                        If SE_Draw.sLineName1 = SE_Draw.sLineName2 Then
                            MsgBox(gCmdNLS.GetNLString("Cmd1.MsgDifferentLines", lMessage), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, gsLocalToolName)
                            SE_Draw.ReleaseSELine2()
                            Exit Sub
                        End If

                        ' SelectedLineMode 0 draws on oDrawingSheet; any other value draws on the
                        ' sheet of the selected view.
                        If SE_Draw.SelectedLineMode = 0 Then

                            bOK = SE_Draw.DrawTangents(oAppl.ActiveDocument, SE_Draw.oDrawingSheet)
                        Else
                            bOK = SE_Draw.DrawTangents(oAppl.ActiveDocument, SE_Draw.oSelectedView.Sheet)
                        End If

                        ' On success the highlight and both lines are cleared for a new pair; on
                        ' failure the first line is kept and only a new second line is needed.
                        If bOK Then


                            SE_Draw.Do2DHighlight(Nothing, False)
                            SE_Draw.ReleaseSELine1()
                            SE_Draw.ReleaseSELine2()
                            gnState = CommandStep.STEP_FIRST_LINE
                        Else
                            SE_Draw.ReleaseSELine2()
                        End If
                    End If
                    SetState(oAppl, oMouse)
                    Exit Sub
                Case CommandStep.STEP_START
                Case Else
            End Select
        Catch ex As Exception

        End Try
        ' Exceptions from the steps are discarded and SetState still runs here, but paths that
        ' leave through Exit Sub inside the Try skip this call.
        SetState(oAppl, oMouse)

    End Sub

    ''' <summary>
    ''' Each step sets its status-bar prompt and locate filter. Only STEP_FIRST_LINE calls
    ''' StartHighlight, and STEP_START clears the filter without enabling locate.
    ''' </summary>
    Public Sub SetState(ByRef oAppl As SolidEdgeFramework_VALRETIA.Application, ByRef oMouse As SolidEdgeFramework_VALRETIA.Mouse)
        'Statusbar setzten und Maus einstellen
        Dim lMessage As Integer
        Select Case gnState
            Case CommandStep.STEP_START
                ToolBase.SetStatusBar(oAppl, gCmdNLS.GetNLString("Cmd1.StatFirstLine", lMessage))
                oMouse.ClearLocateFilter()
                oMouse.EnabledMove = False
                SE_Draw.Do2DHighlight(Nothing, False)
                Exit Sub
            Case CommandStep.STEP_FIRST_LINE
                ToolBase.SetStatusBar(oAppl, gCmdNLS.GetNLString("Cmd1.StatFirstLine", lMessage))
                SE_Draw.StartHighlight(oAppl, SE_Draw.lHighlightColor)
                oMouse.EnabledMove = False
                oMouse.ClearLocateFilter()
                ' Both selection steps use the same locate filter and simple locate mode and
                ' differ only in their prompt.
                oMouse.AddToLocateFilter(0)
                oMouse.LocateMode = MouseLocateModeConstants.LocateSimple
                Exit Sub
            Case CommandStep.STEP_SECOND_LINE
                ToolBase.SetStatusBar(oAppl, gCmdNLS.GetNLString("Cmd1.StatSecondLine", lMessage))
                oMouse.EnabledMove = False
                oMouse.ClearLocateFilter()
                oMouse.AddToLocateFilter(0)
                oMouse.LocateMode = MouseLocateModeConstants.LocateSimple
                Exit Sub
            Case Else
                Exit Sub
        End Select
    End Sub


End Module
