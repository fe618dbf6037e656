' Lets a user pick two lines in a Solid Edge draft, either straight on a sheet or inside one
' drawing view, then draws two new lines from each pick out to where the lines' extensions meet.
' InitEnvironment must run first: it captures the sheet, highlight colour and line style that
' DrawTangents and RestoreEnvironment use later. GetSelectedObject runs once per pick step, sorts
' the pick into a LineMode case and stores the line, its endpoints and a geometric line in module
' fields. DrawTangents reads those fields, and the Release subs drop the COM references they hold.
Option Strict Off
Option Explicit On

Imports SolidEdgeFramework_VALRETIA

Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA

Module SE_Draw

    ''' <summary>
    ''' Line style given to the lines DrawTangents creates; InitLineStyle creates it when the
    ''' document lacks it.
    ''' </summary>
    Public Const TANGENT_LINE_STYLE As String = "Rundungstangente"

    ''' <summary>
    ''' Preferred standard style for InitEnvironment; if this name cannot be activated the English
    ''' name below is tried, then the style that was already active.
    ''' </summary>
    Public Const STD_LINE_STYLE As String = "Sichtbar"
    Public Const STD_LINE_STYLE_ENG As String = "Visible"


    ''' <summary>
    ''' Sheet that was active when InitEnvironment ran; DrawTangents reactivates it at its end, so
    ''' InitEnvironment must have set it first.
    ''' </summary>
    Public oDrawingSheet As SolidEdgeDraft_VALRETIA.Sheet
    ''' <summary>
    ''' Picked Line2d objects for the on-sheet and 2D-in-view modes; the DV fields further down hold
    ''' the picks for the 3D-view mode.
    ''' </summary>
    Private oSelectedLine1 As SolidEdgeFrameworkSupport_VALRETIA.Line2d
    Private oSelectedLine2 As SolidEdgeFrameworkSupport_VALRETIA.Line2d

    ''' <summary>
    ''' View holding the first line in the in-view modes; a second pick must come from a view with
    ''' the same name, and DrawTangents updates it after adding relations in those modes.
    ''' </summary>
    Public oSelectedView As SolidEdgeDraft_VALRETIA.DrawingView

    Private oHighlight As SolidEdgeFramework_VALRETIA.HighlightSet
    ''' <summary>
    ''' Style active before InitEnvironment ran, put back by RestoreEnvironment.
    ''' </summary>
    Private sOldLinearStyle As String
    ''' <summary>
    ''' Whichever standard style InitEnvironment managed to activate; InitLineStyle bases the
    ''' tangent style on it.
    ''' </summary>
    Private sStandardLineStyle As String
    ''' <summary>
    ''' Endpoints of the two picks, filled by the SaveAndHighlight functions; suffix 1 is the first
    ''' pick, suffix 2 the second.
    ''' </summary>
    Private pStart1 As Point2
    Private pStart2 As Point2
    Private pEnd1 As Point2
    Private pEnd2 As Point2
    ''' <summary>
    ''' Lines through each pair of endpoints, which DrawTangents intersects.
    ''' </summary>
    Private Line2d_1 As Line2
    Private Line2d_2 As Line2
    ''' <summary>
    ''' Filled from the application's global highlight colour in InitEnvironment.
    ''' </summary>
    Public lHighlightColor As Integer

    ''' <summary>
    ''' How the first line was picked: a Line2d on the sheet, a DVLine2d in a draft-section view, or
    ''' a Line2d in a viewport-section view. The second pick is checked against it.
    ''' </summary>
    Enum LineMode
        LineOnSheet = 0
        Line3DInView
        Line2DInView
    End Enum

    ''' <summary>
    ''' Set only on the first pick; DrawTangents compares it with 0, which is LineOnSheet.
    ''' </summary>
    Public SelectedLineMode As LineMode
    Private oSelectedDVLine1 As SolidEdgeDraft_VALRETIA.DVLine2d
    Private oSelectedDVLine2 As SolidEdgeDraft_VALRETIA.DVLine2d

    ''' <summary>
    ''' Names of the picked lines, set on each accepted pick.
    ''' </summary>
    Public sLineName1 As String
    Public sLineName2 As String

    ''' <summary>
    ''' Drops both picks and the captured sheet; the fields are set to Nothing here because
    ''' ReleaseCOM cannot clear the caller's variable.
    ''' </summary>
    Public Sub ReleaseSEObjects()
        Call ReleaseSELine1()
        Call ReleaseSELine2()
        Call ReleaseCOM(oDrawingSheet)
        oDrawingSheet = Nothing
    End Sub

    ''' <summary>
    ''' Clears the highlight, then releases the first line in both of its possible forms and the
    ''' stored view, so a new first pick starts clean.
    ''' </summary>
    Public Sub ReleaseSELine1()
        Call Do2DHighlight(Nothing, False)
        Call ReleaseCOM(oSelectedLine1)
        oSelectedLine1 = Nothing
        Call ReleaseCOM(oSelectedDVLine1)
        oSelectedDVLine1 = Nothing
        Call ReleaseCOM(oSelectedView)
        oSelectedView = Nothing
    End Sub

    ''' <summary>
    ''' Releases only the second pick; the highlight and view belong to the first pick and are left
    ''' alone.
    ''' </summary>
    Public Sub ReleaseSELine2()
        Call ReleaseCOM(oSelectedLine2)
        oSelectedLine2 = Nothing
        Call ReleaseCOM(oSelectedDVLine2)
        oSelectedDVLine2 = Nothing
    End Sub

    ''' <summary>
    ''' Captures document state and switches to a standard visible style. If the active document
    ''' cannot be read as a draft document, the first Try fails before oLinearStyles is set and the
    ''' sub exits without touching styles.
    ''' </summary>
    Public Sub InitEnvironment(ByRef oAppl As SolidEdgeFramework_VALRETIA.Application)
        Dim oLinearStyles As SolidEdgeFramework_VALRETIA.LinearStyles = Nothing
        Try
            Dim oDoc As SolidEdgeDraft_VALRETIA.DraftDocument
            oDoc = oAppl.ActiveDocument
            oLinearStyles = oDoc.LinearStyles
            ' The colour is written into lHighlightColor through the by-reference second argument.
            oAppl.GetGlobalParameter(SolidEdgeFramework_VALRETIA.ApplicationGlobalConstants.seApplicationGlobalHighlightColor, lHighlightColor)
            sOldLinearStyle = oLinearStyles.Active
            ' Defaults the standard style to the current one in case no fallback below runs.
            sStandardLineStyle = sOldLinearStyle
            oDrawingSheet = oDoc.ActiveSheet
        Catch ex As Exception
        End Try
        If oLinearStyles Is Nothing Then Exit Sub

        ' Tries the German name, then the English one; sStandardLineStyle ends up as the name that
        ' took effect, and if both fail the original style is reactivated.
        Try

            sStandardLineStyle = STD_LINE_STYLE
            oLinearStyles.Active = STD_LINE_STYLE
        Catch ex As Exception
            Try
                oLinearStyles.Active = STD_LINE_STYLE_ENG
                sStandardLineStyle = STD_LINE_STYLE_ENG
            Catch ex2 As Exception
                oLinearStyles.Active = sOldLinearStyle
                sStandardLineStyle = sOldLinearStyle
            End Try
        End Try

        Call ReleaseCOM(oLinearStyles)
    End Sub

    ''' <summary>
    ''' Reactivates the style saved by InitEnvironment; any failure, such as no draft document being
    ''' active, is ignored.
    ''' </summary>
    Public Sub RestoreEnvironment(ByRef oAppl As SolidEdgeFramework_VALRETIA.Application)
        Dim oLinearStyles As SolidEdgeFramework_VALRETIA.LinearStyles = Nothing

        Try
            oLinearStyles = CType(oAppl.ActiveDocument, DraftDocument).LinearStyles
            oLinearStyles.Active = sOldLinearStyle
        Catch ex As Exception
        End Try

        Call ReleaseCOM(oLinearStyles)
    End Sub

    ''' <summary>
    ''' Makes the tangent style active, first creating it if absent from sStandardLineStyle with
    ''' half that style's width, e.g. a width of 0.5 becomes 0.25. Errors while creating are
    ''' swallowed and activation is still attempted.
    ''' </summary>
    Public Sub InitLineStyle(ByRef oDoc As DraftDocument)
        Dim oLinearStyles As SolidEdgeFramework_VALRETIA.LinearStyles = Nothing
        Dim oLinearStyle As SolidEdgeFramework_VALRETIA.LinearStyle = Nothing

        Try

            oLinearStyles = oDoc.LinearStyles

            If ContainsLineStyle(oLinearStyles, TANGENT_LINE_STYLE) Then
                oLinearStyle = oLinearStyles.Item(TANGENT_LINE_STYLE)
            Else
                Try
                    oLinearStyle = oLinearStyles.Item(sStandardLineStyle)
                    oLinearStyles.Add(TANGENT_LINE_STYLE, sStandardLineStyle)
                    ' The width is read before the standard style object is released and replaced
                    ' by the new one.
                    Dim oldWidth As Object = oLinearStyle.Width
                    Call ReleaseCOM(oLinearStyle)
                    oLinearStyle = oLinearStyles.Item(TANGENT_LINE_STYLE)
                    oLinearStyle.Width = oldWidth / 2
                Catch ex As Exception
                End Try

            End If
            oLinearStyles.Active = TANGENT_LINE_STYLE
        Catch ex As Exception
        End Try

        ' Both calls tolerate Nothing, so they run whichever path was taken.
        Call ReleaseCOM(oLinearStyle)
        Call ReleaseCOM(oLinearStyles)
    End Sub

    ''' <summary>
    ''' Linear search by name over the 1-based collection; an empty collection gives False.
    ''' </summary>
    Private Function ContainsLineStyle(ByVal ThisLineStyles As SolidEdgeFramework_VALRETIA.LinearStyles, ByVal StyleName As String) As Boolean
        Dim iCount As Integer
        For iCount = 1 To ThisLineStyles.Count
            If ThisLineStyles.Item(iCount).Name = StyleName Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Classifies one pick and, if it is a suitable line, stores and highlights it for the given
    ''' step; returns False for anything else and for any error. A first-step call discards both
    ''' earlier picks so a restarted selection never mixes with old data.
    ''' </summary>
    Public Function GetSelectedObject(ByRef oObject As Object, ByVal CmdStep As RndTan.CommandStep) As Boolean
        GetSelectedObject = False

        If CmdStep = RndTan.CommandStep.STEP_FIRST_LINE Then
            Call ReleaseSELine1()
            Call ReleaseSELine2()
        End If

        Try
            ' Type is read by reflection because the pick arrives as a plain Object; view picks
            ' repeat the same read on the reference's Object.
            Dim seObjectType As SolidEdgeFramework_VALRETIA.ObjectType = oObject.GetType().InvokeMember("Type", Reflection.BindingFlags.GetProperty, Nothing, oObject, Nothing)
            If seObjectType = ObjectType.igReference Then
                ' Either a line in a 3D view or a 2D line on a sheet
                If GetSEObjectType(DirectCast(oObject, SolidEdgeFramework_VALRETIA.Reference).Parent) = ObjectType.igDrawingViewObject Then
                    Dim sectionType As SheetSectionTypeConstants = DirectCast(DirectCast(oObject, SolidEdgeFramework_VALRETIA.Reference).Parent, SolidEdgeDraft_VALRETIA.DrawingView).Sheet.SectionType
                    ' Viewport sections yield Line2d elements and draft sections yield DVLine2d
                    ' elements; each kind goes to its own save routine.
                    If sectionType = SheetSectionTypeConstants.igViewportSection Then
                        seObjectType = oObject.object.GetType().InvokeMember("Type", Reflection.BindingFlags.GetProperty, Nothing, oObject.object, Nothing)
                        If seObjectType = ObjectType.igLine2d Then
                            GetSelectedObject = SaveAndHighlight2DLine(oObject, CmdStep)
                        End If
                    ElseIf sectionType = SheetSectionTypeConstants.igDraftSection Then
                        seObjectType = oObject.object.GetType().InvokeMember("Type", Reflection.BindingFlags.GetProperty, Nothing, oObject.object, Nothing)
                        If seObjectType = ObjectType.igDVLine2d Then
                            GetSelectedObject = SaveAndHighlightDVLine(oObject, CmdStep)
                        End If
                    End If
                End If
            ElseIf seObjectType = ObjectType.igLine2d Then
                ' A line on a sheet selected 
                GetSelectedObject = SaveAndHighlightLine(oObject, CmdStep)
            End If
        Catch

        End Try
    End Function

    ''' <summary>
    ''' Reads the Type property of any COM object late-bound.
    ''' </summary>
    Private Function GetSEObjectType(ByVal ComObject As Object) As SolidEdgeFramework_VALRETIA.ObjectType
        GetSEObjectType = ComObject.GetType().InvokeMember("Type", Reflection.BindingFlags.GetProperty, Nothing, ComObject, Nothing)
    End Function

    ''' <summary>
    ''' Needs both picks stored. If the two lines have no intersection a parallel message is shown
    ''' and False returned; otherwise one new line per pick is drawn from an endpoint to the
    ''' intersection, the two are joined there and each is bound to its pick. Returns True once the
    ''' joined lines exist.
    ''' </summary>
    Public Function DrawTangents(ByVal oDraftDoc As SolidEdgeDraft_VALRETIA.DraftDocument, ByVal oSheet As SolidEdgeDraft_VALRETIA.Sheet) As Boolean
        DrawTangents = False
        ' Activating the tangent style first gives the new lines that style.
        Call InitLineStyle(oDraftDoc)

        Dim oOneLine1 As SolidEdgeFrameworkSupport_VALRETIA.Line2d = Nothing
        Dim oOneLine2 As SolidEdgeFrameworkSupport_VALRETIA.Line2d = Nothing
        Dim oLines2Draft As SolidEdgeFrameworkSupport_VALRETIA.Lines2d = Nothing
        Dim oRelations As SolidEdgeFrameworkSupport_VALRETIA.Relations2d = Nothing

        Dim pIntersection As Point2
        If V2PointOfIntersectionLineLine(Line2d_1, Line2d_2, pIntersection) Then

            Dim lParam1, lParam2 As Double

            ' check if direction of line1 is correct
            lParam1 = V2ParameterOfPointOnLineFromPointToPoint(pIntersection, pStart1, pEnd1)
            lParam2 = V2ParameterOfPointOnLineFromPointToPoint(pIntersection, pStart2, pEnd2)

            ' The command is refused when either parameter is zero or positive, so both must be
            ' negative to go on; the message is shown and the result stays False.
            If lParam1 >= 0 Or lParam2 >= 0 Then
                Dim Tnr As Integer
                MsgBox(RndTan.gCmdNLS.GetNLString("Cmd1.MsgIntersectOnLine", Tnr), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, RndTan.gsLocalToolName)
                Exit Function
            End If

            oLines2Draft = oSheet.Lines2d

            ' A parameter of exactly -1 uses the start point as the far end of the new line, any
            ' other negative value uses the end point; e.g. lParam1 = -1 makes the first new line
            ' run from pStart1 to the intersection.
            If lParam1 = -1 Then
                oOneLine1 = oLines2Draft.AddBy2Points(pStart1.x, pStart1.y, pIntersection.x, pIntersection.y)
            Else
                oOneLine1 = oLines2Draft.AddBy2Points(pEnd1.x, pEnd1.y, pIntersection.x, pIntersection.y)
            End If

            If lParam2 = -1 Then
                oOneLine2 = oLines2Draft.AddBy2Points(pStart2.x, pStart2.y, pIntersection.x, pIntersection.y)
            Else
                oOneLine2 = oLines2Draft.AddBy2Points(pEnd2.x, pEnd2.y, pIntersection.x, pIntersection.y)
            End If

            oRelations = oSheet.Relations2d

            ' End B of each new line is its intersection end, so this keypoint joins the two new
            ' lines at the corner.
            oRelations.AddKeypoint(oOneLine1, SolidEdgeFrameworkSupport_VALRETIA.SegEndConstants.igLineEndB, oOneLine2, SolidEdgeFrameworkSupport_VALRETIA.SegEndConstants.igLineEndB)

            DrawTangents = True
            ' Nonzero means an in-view mode, where the relations target the DV lines or the view's
            ' 2D lines according to the mode.
            If SelectedLineMode <> 0 Then
                Dim Line1, Line2 As Object
                If SelectedLineMode = LineMode.Line3DInView Then
                    Line1 = oSelectedDVLine1
                    Line2 = oSelectedDVLine2
                Else
                    Line1 = oSelectedLine1
                    Line2 = oSelectedLine2
                End If
                ' End A of the new line is the point it was drawn from, so it is tied to the same
                ' end of the pick: A when the start point was used, B when the end point was.
                If lParam1 = -1 Then
                    oRelations.AddKeypoint(oOneLine1, SolidEdgeFrameworkSupport_VALRETIA.SegEndConstants.igLineEndA, Line1, SolidEdgeFrameworkSupport_VALRETIA.SegEndConstants.igLineEndA)
                Else
                    oRelations.AddKeypoint(oOneLine1, SolidEdgeFrameworkSupport_VALRETIA.SegEndConstants.igLineEndA, Line1, SolidEdgeFrameworkSupport_VALRETIA.SegEndConstants.igLineEndB)
                End If

                If lParam2 = -1 Then
                    oRelations.AddKeypoint(oOneLine2, SolidEdgeFrameworkSupport_VALRETIA.SegEndConstants.igLineEndA, Line2, SolidEdgeFrameworkSupport_VALRETIA.SegEndConstants.igLineEndA)
                Else
                    oRelations.AddKeypoint(oOneLine2, SolidEdgeFrameworkSupport_VALRETIA.SegEndConstants.igLineEndA, Line2, SolidEdgeFrameworkSupport_VALRETIA.SegEndConstants.igLineEndB)
                End If

                ' Colinear relations keep each new line on the line of its pick.
                oRelations.AddColinear(Line1, oOneLine1)
                oRelations.AddColinear(Line2, oOneLine2)
                Line1 = Nothing
                Line2 = Nothing

                ' Refreshes the view so the added relations take effect in it.
                oSelectedView.Update()
            Else
                ' Sheet mode applies the same pattern straight to the picked Line2d objects.
                If lParam1 = -1 Then
                    oRelations.AddKeypoint(oOneLine1, SolidEdgeFrameworkSupport_VALRETIA.SegEndConstants.igLineEndA, oSelectedLine1, SolidEdgeFrameworkSupport_VALRETIA.SegEndConstants.igLineEndA)
                Else
                    oRelations.AddKeypoint(oOneLine1, SolidEdgeFrameworkSupport_VALRETIA.SegEndConstants.igLineEndA, oSelectedLine1, SolidEdgeFrameworkSupport_VALRETIA.SegEndConstants.igLineEndB)
                End If

                If lParam2 = -1 Then
                    oRelations.AddKeypoint(oOneLine2, SolidEdgeFrameworkSupport_VALRETIA.SegEndConstants.igLineEndA, oSelectedLine2, SolidEdgeFrameworkSupport_VALRETIA.SegEndConstants.igLineEndA)
                Else
                    oRelations.AddKeypoint(oOneLine2, SolidEdgeFrameworkSupport_VALRETIA.SegEndConstants.igLineEndA, oSelectedLine2, SolidEdgeFrameworkSupport_VALRETIA.SegEndConstants.igLineEndB)
                End If

                oRelations.AddColinear(oSelectedLine1, oOneLine1)
                oRelations.AddColinear(oSelectedLine2, oOneLine2)

            End If
        Else
            Dim Tnr As Integer
            MsgBox(RndTan.gCmdNLS.GetNLString("Cmd1.MsgParallel", Tnr), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, RndTan.gsLocalToolName)
        End If
        ' Returns to the sheet captured by InitEnvironment.
        oDrawingSheet.Activate()
        Call ReleaseCOM(oLines2Draft)
        Call ReleaseCOM(oRelations)

        Call ReleaseCOM(oOneLine1)
        Call ReleaseCOM(oOneLine2)
    End Function

    ''' <summary>
    ''' On the first call reuses the document's first highlight set after clearing it, or adds one
    ''' when none exist, and applies Color; CInt narrows the Long, and any failure leaves oHighlight
    ''' Nothing. Later calls only clear and redraw the existing set.
    ''' </summary>
    Public Sub StartHighlight(ByRef oAppl As SolidEdgeFramework_VALRETIA.Application, ByVal Color As Long)
        Dim oHighlights As SolidEdgeFramework_VALRETIA.HighlightSets = Nothing
        If oHighlight Is Nothing Then
            Try

                oHighlights = CType(oAppl.ActiveDocument, SolidEdgeFramework_VALRETIA.SolidEdgeDocument).HighlightSets

                If oHighlights.Count = 0 Then
                    oHighlight = oHighlights.Add()
                Else
                    oHighlight = oHighlights.Item(1)
                    oHighlight.RemoveAll()
                End If

                oHighlight.Color = CInt(Color)
                Call ReleaseCOM(oHighlights)
            Catch ex As Exception
            End Try
        Else
            oHighlight.RemoveAll()
            oHighlight.Draw()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the set and drops the reference, so the next StartHighlight fetches or adds a set
    ''' again.
    ''' </summary>
    Public Sub StopHighlight()

        If Not oHighlight Is Nothing Then
            Try

                oHighlight.Delete()

            Catch

            End Try
        End If

        Call ReleaseCOM(oHighlight)
        oHighlight = Nothing
    End Sub

    ''' <summary>
    ''' Adds an object to the highlight and redraws, or with Nothing clears it. Adding needs a set
    ''' from StartHighlight, while clearing swallows errors so it also runs when no set exists. Both
    ''' branches add the same way, so IsInView does not change the result.
    ''' </summary>
    Public Sub Do2DHighlight(ByRef oObject As Object, ByVal IsInView As Boolean)

        If Not oObject Is Nothing Then

            If IsInView = True Then
                oHighlight.AddItem(oObject)
            Else
                oHighlight.AddItem(oObject)
            End If

            oHighlight.Draw()
        Else
            Try
                oHighlight.RemoveAll()
                oHighlight.Draw()
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Handles a DVLine2d picked in a draft-section view. The first step records mode, view and
    ''' line, highlights the reference and stores endpoints; the second step is refused if the first
    ''' pick was on the sheet or came from a view with another name. Returns True only when the pick
    ''' is stored.
    ''' </summary>
    Private Function SaveAndHighlightDVLine(ByRef oLineRef As SolidEdgeFramework_VALRETIA.Reference, ByVal CmdStep As RndTan.CommandStep) As Boolean
        Dim oSelectedDrView2 As SolidEdgeDraft_VALRETIA.DrawingView = Nothing

        SaveAndHighlightDVLine = False
        Dim Tnr As Integer

        If CmdStep = RndTan.CommandStep.STEP_FIRST_LINE Then
            SelectedLineMode = LineMode.Line3DInView
            oSelectedView = oLineRef.ImmediateParent

            'DVLine2d
            oSelectedDVLine1 = oLineRef.Object
            sLineName1 = oSelectedDVLine1.Name
            ' The reference, not the bare line, is highlighted.
            Do2DHighlight(oLineRef, True)
            SaveAndHighlightDVLine = True

            oSelectedDVLine1.GetStartPoint(pStart1.x, pStart1.y)
            oSelectedDVLine1.GetEndPoint(pEnd1.x, pEnd1.y)
            Line2d_1 = V2LineThroughTwoPoints(pStart1, pEnd1)

        ElseIf CmdStep = RndTan.CommandStep.STEP_SECOND_LINE Then
            If SelectedLineMode = LineMode.LineOnSheet Then
                MsgBox(RndTan.gCmdNLS.GetNLString("Cmd1.MsgNoViewAllowed", Tnr), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, RndTan.gsLocalToolName)
                Exit Function
            End If

            'DVLine2d
            oSelectedDrView2 = oLineRef.ImmediateParent
            ' Views are matched by name, not by object identity.
            If oSelectedDrView2.Name <> oSelectedView.Name Then
                MsgBox(RndTan.gCmdNLS.GetNLString("Cmd1.MsgWrongView", Tnr), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, RndTan.gsLocalToolName)
                Exit Function
            End If
            oSelectedDVLine2 = oLineRef.Object
            sLineName2 = oSelectedDVLine2.Name

            SaveAndHighlightDVLine = True

            oSelectedDVLine2.GetStartPoint(pStart2.x, pStart2.y)
            oSelectedDVLine2.GetEndPoint(pEnd2.x, pEnd2.y)
            Line2d_2 = V2LineThroughTwoPoints(pStart2, pEnd2)
        End If
        ' Only the local second view is released; oSelectedView stays held for DrawTangents.
        Call ReleaseCOM(oSelectedDrView2)
    End Function

    ''' <summary>
    ''' Same flow as SaveAndHighlightDVLine for a Line2d in a viewport-section view, storing it in
    ''' oSelectedLine1 or oSelectedLine2 instead of the DV fields.
    ''' </summary>
    Private Function SaveAndHighlight2DLine(ByRef oLineRef As SolidEdgeFramework_VALRETIA.Reference, ByVal CmdStep As RndTan.CommandStep) As Boolean
        Dim oSelectedDrView2 As SolidEdgeDraft_VALRETIA.DrawingView = Nothing

        SaveAndHighlight2DLine = False
        Dim Tnr As Integer

        If CmdStep = RndTan.CommandStep.STEP_FIRST_LINE Then
            SelectedLineMode = LineMode.Line2DInView
            oSelectedView = oLineRef.ImmediateParent

            'Line2d
            oSelectedLine1 = oLineRef.Object
            sLineName1 = oSelectedLine1.Name
            Do2DHighlight(oLineRef, True)
            SaveAndHighlight2DLine = True

            oSelectedLine1.GetStartPoint(pStart1.x, pStart1.y)

            oSelectedLine1.GetEndPoint(pEnd1.x, pEnd1.y)

            Line2d_1 = V2LineThroughTwoPoints(pStart1, pEnd1)
        ElseIf CmdStep = RndTan.CommandStep.STEP_SECOND_LINE Then
            If SelectedLineMode = LineMode.LineOnSheet Then
                MsgBox(RndTan.gCmdNLS.GetNLString("Cmd1.MsgNoViewAllowed", Tnr), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, RndTan.gsLocalToolName)
                Exit Function
            End If

            'Line2d
            oSelectedDrView2 = oLineRef.ImmediateParent
            If oSelectedDrView2.Name <> oSelectedView.Name Then
                MsgBox(RndTan.gCmdNLS.GetNLString("Cmd1.MsgWrongView", Tnr), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, RndTan.gsLocalToolName)
                Exit Function
            End If

            oSelectedLine2 = oLineRef.Object
            sLineName2 = oSelectedLine2.Name
            SaveAndHighlight2DLine = True

            oSelectedLine2.GetStartPoint(pStart2.x, pStart2.y)
            oSelectedLine2.GetEndPoint(pEnd2.x, pEnd2.y)
            Line2d_2 = V2LineThroughTwoPoints(pStart2, pEnd2)

        End If
        Call ReleaseCOM(oSelectedDrView2)
    End Function

    ''' <summary>
    ''' Handles a Line2d picked straight on the sheet; no view is stored, and a second pick is
    ''' accepted only if the first was also on the sheet.
    ''' </summary>
    Private Function SaveAndHighlightLine(ByRef oLine As SolidEdgeFrameworkSupport_VALRETIA.Line2d, ByVal CmdStep As RndTan.CommandStep) As Boolean
        SaveAndHighlightLine = False
        Dim Tnr As Integer

        If CmdStep = RndTan.CommandStep.STEP_FIRST_LINE Then
            SelectedLineMode = LineMode.LineOnSheet
            oSelectedLine1 = oLine
            sLineName1 = oSelectedLine1.Name

            ' The line itself is highlighted, as there is no reference wrapping it.
            Do2DHighlight(oSelectedLine1, False)
            SaveAndHighlightLine = True

            oSelectedLine1.GetStartPoint(pStart1.x, pStart1.y)
            oSelectedLine1.GetEndPoint(pEnd1.x, pEnd1.y)
            Line2d_1 = V2LineThroughTwoPoints(pStart1, pEnd1)
        ElseIf CmdStep = RndTan.CommandStep.STEP_SECOND_LINE Then
            If SelectedLineMode <> LineMode.LineOnSheet Then
                MsgBox(RndTan.gCmdNLS.GetNLString("Cmd1.MsgWrongView", Tnr), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, RndTan.gsLocalToolName)
                Exit Function
            End If

            oSelectedLine2 = oLine
            sLineName2 = oSelectedLine2.Name
            SaveAndHighlightLine = True

            oSelectedLine2.GetStartPoint(pStart2.x, pStart2.y)
            oSelectedLine2.GetEndPoint(pEnd2.x, pEnd2.y)
            Line2d_2 = V2LineThroughTwoPoints(pStart2, pEnd2)
        End If
    End Function


End Module
