' Holds the module state shared by the command: the current step gState, the kind of selected
' geometry, the NLS object used for messages, the flag telling the idle handler that a step hid
' the form, and the user options. The lifecycle procedures forward to SE_DrawBead. SetState
' applies the status text, form visibility and mouse locate settings for whatever step gState
' holds, so callers set gState first. TestBeadSize checks and formats the bead size the user
' entered.
Option Explicit On

Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeConstants_VALRETIA

Module Weld2D
    Const CONF_TOP As String = "FormTop"
    Const CONF_LEFT As String = "FormLeft"
    Const CONF_FLOAT As String = "FormFloat"
    Const CONF_BEADSIZE As String = "BeadSize"

    ''' <summary>
    ''' SetState has one branch for each value.
    ''' </summary>
    Public Enum CommandStep As Short
        STEP_START
        STEP_SECTION_START
        STEP_SECTION_END
        STEP_DIRECTION
        STEP_GENERATE
    End Enum
    Public Enum DrawMode As Short
        MODE_NONE
        MODE_LINE
        MODE_ARC
        MODE_CIRCLE
    End Enum

    Public gState As CommandStep
    Public gSelectedObjectType As DrawMode
    Public gCmdNLS As VALRETIA.Framework.Text.NLS
    ''' <summary>
    ''' Set while a picking step hides the form, so the idle handler in ToolCommands does not show
    ''' it again.
    ''' </summary>
    Public gIsHiddenByStep As Boolean = False
    ''' <summary>
    ''' Read at every StartCommand and saved on Terminate by ToolCommands.
    ''' </summary>
    Friend ConfUser As New CustomOptions
    Friend DoHidden As Boolean = False
    Friend DoPartial As Boolean = False


    ''' <summary>
    ''' Accepts parsed values from 0.0001 to 0.02 inclusive and returns the value times 1000, e.g. a
    ''' parsed 0.005 sets Formated and returns 5. Unparsable input leaves the value at 0, so its
    ''' message is replaced by the too-small one. The scaled value is returned even on error and
    ''' ErrorMessage is left untouched on success, so callers judge the result by ErrorMessage.
    ''' </summary>
    Public Function TestBeadSize(ByVal UserInput As String, ByRef Formated As String, ByRef ErrorMessage As String) As Double
        Dim BSize As Double = 0
        Dim NlsErrors As Integer
        Try
            BSize = SE_DrawBead.goUom.ParseUnit(1, UserInput)
        Catch ex As Exception
            ErrorMessage = gCmdNLS.GetNLString("Cmd1.MsgNoNumber", NlsErrors)
        End Try
        If BSize < 0.0001 Then
            ErrorMessage = gCmdNLS.GetNLString("Cmd1.MsgBeadSizeTooSmall", NlsErrors)
        Else
            If BSize > 0.02 Then
                ErrorMessage = gCmdNLS.GetNLString("Cmd1.MsgBeadSizeTooLarge", NlsErrors)
            Else
                Formated = SE_DrawBead.goUom.FormatUnit(1, BSize)
            End If
        End If
        Return BSize * 1000
    End Function

    Public Sub InitCommand(ByRef oAppl As SolidEdgeFramework_VALRETIA.Application)
        ' InitCommand runs on every activation, so each one restarts the interaction at
        ' STEP_START.
        gState = CommandStep.STEP_START
        Call SE_DrawBead.InitSEEnvironment(oAppl)
    End Sub

    Public Sub ReactivateCommand(ByRef oAppl As SolidEdgeFramework_VALRETIA.Application)
        SE_DrawBead.UpdateHighlight(oAppl, Nothing)
    End Sub

    Public Sub DeactivateCommand(ByRef oAppl As SolidEdgeFramework_VALRETIA.Application)
        SE_DrawBead.UpdateHighlight(oAppl, Nothing)
    End Sub

    Public Sub TerminateCommand(ByRef oAppl As SolidEdgeFramework_VALRETIA.Application)
        ' The highlight is deleted before the environment is restored and the objects are
        ' released.
        SE_DrawBead.DeleteHighlight()
        SE_DrawBead.RestoreSEEnvironment(oAppl)
        SE_DrawBead.ReleaseObjects()
    End Sub
    ''----------------------------------------------------------------------------------------------
    Public Sub SetState(ByRef oAppl As SolidEdgeFramework_VALRETIA.Application, ByRef oMouse As Mouse, ByRef oForm As frmSchweissnaht)
        Dim NlsErrors As Integer
        Select Case gState
            Case CommandStep.STEP_START
                Call ToolBase.SetStatusBar(oAppl, gCmdNLS.GetNLString("Cmd1.StateSelectLine", NlsErrors))
                gIsHiddenByStep = False
                If oForm.Visible = False Then
                    oForm.Show()
                End If
                ' The first step shows the form, clears any highlight and sets a single locate
                ' filter entry, with move events off.
                SE_DrawBead.DeleteHighlight()
                oMouse.EnabledMove = False
                oMouse.ClearLocateFilter()
                oMouse.AddToLocateFilter(0)
                oMouse.LocateMode = 1
            Case CommandStep.STEP_SECTION_START
                gIsHiddenByStep = True
                oForm.Hide()
                Call ToolBase.SetStatusBar(oAppl, gCmdNLS.GetNLString("Cmd1.StateSectionStart", NlsErrors))
                oMouse.LocateMode = 0
                oMouse.EnabledMove = False
            Case CommandStep.STEP_SECTION_END
                gIsHiddenByStep = True
                oForm.Hide()
                Call ToolBase.SetStatusBar(oAppl, gCmdNLS.GetNLString("Cmd1.StateSectionEnd", NlsErrors))
                oMouse.LocateMode = 0
                oMouse.EnabledMove = False
            Case CommandStep.STEP_DIRECTION
                Call ToolBase.SetStatusBar(oAppl, gCmdNLS.GetNLString("Cmd1.StateDirection", NlsErrors))
                oForm.Hide()
                gIsHiddenByStep = True
                oMouse.ClearLocateFilter()
                oMouse.LocateMode = 3
                ' Only the direction step turns move events on.
                oMouse.EnabledMove = True
            Case CommandStep.STEP_GENERATE
                Call ToolBase.SetStatusBar(oAppl, gCmdNLS.GetNLString("Cmd1.StateGenerate", NlsErrors))
                oMouse.ClearLocateFilter()
                oMouse.LocateMode = 3
                oMouse.EnabledMove = False
                ' The generate step clears the flag so idle handling may show the form again,
                ' though SetState itself does not show it.
                SE_DrawBead.DeleteHighlight()
                gIsHiddenByStep = False

        End Select
    End Sub
End Module
