' Previews and draws weld bead symbols along a picked line, circle or arc on a draft sheet. Each
' bead is a short arc, and all beads go into one named group. InitSEEnvironment must run first,
' because it fixes the bead size, highlight colors and usable line style names that later calls
' read. GetSelectedObject then checks the pick and caches its geometry and arrow points in module
' fields. ShowSectionStart and ShowSectionEnd narrow the pick to a clicked section,
' UpdateDirection and ShowDirection choose and preview the bead side, and DrawBead builds the
' group from that cached state. DeleteHighlight, ReleaseObjects and RestoreSEEnvironment remove
' the temporary sheet graphics and put the original active line style back.
Option Explicit On

Imports System.Math
Imports System.Runtime.InteropServices
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgeConstants_VALRETIA
Imports VALRETIA
Imports VALRETIAToolInterface
Imports VALRETIA.Framework

''' <summary>
''' Every field below is module-level, so one selection, one preview and one set of cached points
''' exist at a time, and each public routine reads or replaces them.
''' </summary>
Module SE_DrawBead

    ''' <summary>
    ''' Units of the active document, fetched in InitSEEnvironment and used by DrawBead to format
    ''' the bead size into the group name; ReleaseObjects releases it, so InitSEEnvironment has to
    ''' run again before the next DrawBead.
    ''' </summary>
    Public goUom As UnitsOfMeasure

    ''' <summary>
    ''' Bead size used for all geometry: the configured value divided by 1000 and multiplied by the
    ''' square root of 2. It is the arrow length on each side of the element, the spacing between
    ''' beads and the chord of each bead arc.
    ''' </summary>
    Public gdBeadSize As Double

    ''' <summary>
    ''' Element the beads are placed on, in its own coordinates; when m_bObjectInView is True those
    ''' coordinates belong to m_oSelectedView, so sheet clicks go through SheetToView and every
    ''' point drawn on the sheet goes through ViewToSheet.
    ''' </summary>
    Private m_oSelectedObject As Object
    Private m_oSelectedView As DrawingView
    Private m_bObjectInView As Boolean

    ''' <summary>
    ''' Active linear style at InitSEEnvironment time, put back by RestoreSEEnvironment.
    ''' </summary>
    Private m_sOldLinearStyle As String

    ''' <summary>
    ''' Side code 1, 2 or 3 from the position tests in UpdateDirection; ShowDirection and DrawBead
    ''' read 1 as the left offset, 2 as the right offset and 3 as straddling the element.
    ''' </summary>
    Private m_nBeadSide As Short

    ''' <summary>
    ''' Raw sheet clicks that bound a partial section, plus the angle of each click about m_pCenter
    ''' for circles and arcs; GetSelectedObject presets the angles to the whole arc, so a
    ''' non-partial arc uses its full span.
    ''' </summary>
    Private m_pSectionStartClick As Geometry.Point2D
    Private m_pSectionEndClick As Geometry.Point2D
    Private m_dSectionStartAngle As Double
    Private m_dSectionEndAngle As Double

    ''' <summary>
    ''' Line end points in element coordinates; for arcs they hold start and end after orientation
    ''' is normalized, and in line mode the section routines move them to the section ends.
    ''' </summary>
    Private m_pStart As Geometry.Point2D
    Private m_pEnd As Geometry.Point2D
    Private m_dLineAngle As Double

    ''' <summary>
    ''' Center and unscaled radius of a circle or arc; DrawBead shrinks m_dCircleRadius by half a
    ''' bead size for side 3 of circles and arcs.
    ''' </summary>
    Private m_pCenter As Geometry.Point2D
    Private m_dCircleRadius As Double

    ''' <summary>
    ''' Temporary arrow lines on the sheet that show the bead side; the second one is used for
    ''' partial sections and arcs, which show an arrow at each end.
    ''' </summary>
    Private m_oArrow1 As Line2d
    Private m_oArrow2 As Line2d

    ''' <summary>
    ''' m_oHighlight1 is a copy of the selected element drawn in the selection color; m_oHighlight2
    ''' marks the chosen side between the section ends for partial sections and arcs.
    ''' DeleteHighlight and ReleaseObjects delete both.
    ''' </summary>
    Private m_oHighlight1 As Object
    Private m_oHighlight2 As Object

    ''' <summary>
    ''' Names of the visible and hidden standard styles actually found in the document, used as
    ''' clone sources by InitLineStyle.
    ''' </summary>
    Private m_LineStyleSichtbar As String
    Private m_LineStyleVerdeckt As String

    ''' <summary>
    ''' Application highlight and selection colors, read in InitSEEnvironment; the initializer on
    ''' m_SelectedElementColor applies only until that read has run.
    ''' </summary>
    Private m_HighlightColor As Integer
    Private m_SelectedElementColor As Integer = 16776960

    ''' <summary>
    ''' Bead count and measured length (line length, circumference or arc length); m_lLine is a
    ''' helper line along the element or, for circles and arcs, from the center outward.
    ''' </summary>
    Private m_BeadCount As Short
    Private m_LineLenght As Double
    Private m_lLine As Geometry.Line2D

    ''' <summary>
    ''' Arc interval in radians, arranged so start is below end and shifted by 2π when needed, plus
    ''' the radius multiplied by the view scale for sheet highlights.
    ''' </summary>
    Private m_dArcStartAngle As Double
    Private m_dArcEndAngle As Double
    Private m_dScaledRadius As Double

    ''' <summary>
    ''' Arrow points at the first and second section end: the point on the element and the two
    ''' points one bead size away on either side of it, across the element.
    ''' </summary>
    Private m_pArrowStart1 As Geometry.Point2D
    Private m_pArrowEndLeft1 As Geometry.Point2D
    Private m_pArrowEndRight1 As Geometry.Point2D

    Private m_pArrowStart2 As Geometry.Point2D
    Private m_pArrowEndLeft2 As Geometry.Point2D
    Private m_pArrowEndRight2 As Geometry.Point2D

    Public Const UnitDistance As SolidEdgeFramework_VALRETIA.UnitTypeConstants = SolidEdgeFramework_VALRETIA.UnitTypeConstants.igUnitDistance

    ''' <summary>
    ''' Group names start with this prefix, and IsArcInBeadGroup relies on it to reject arcs of
    ''' existing beads as new targets.
    ''' </summary>
    Public Const BEAD_GROUP = "Schweißung"
    Public Const BEAD_LINE_STYLE = "Schweißung"
    Public Const BEAD_HIDDEN_LINE_STYLE = "Schweißung verdeckt"
    ''' <summary>
    ''' Expected names of the standard visible and hidden styles; InitSEEnvironment falls back to
    ''' other names when the document lacks them.
    ''' </summary>
    Public Const STD_LINE_STYLE = "Sichtbar"
    Public Const STD_HIDDEN_LINE_STYLE = "Verdeckt"

    ''' <summary>
    ''' Caches units, bead size, colors and style names for the other routines and remembers the
    ''' active style; it needs an active draft document and must precede any selection or drawing.
    ''' </summary>
    Public Sub InitSEEnvironment(ByRef oAppl As SolidEdgeFramework_VALRETIA.Application)
        Dim oDoc As Object = Nothing
        Dim oLinStyls As LinearStyles = Nothing

        oDoc = oAppl.ActiveDocument
        goUom = oDoc.UnitsOfMeasure

        ' Example: a configured size of 2 gives 0.002 × 1.41421 = 0.0028284, which every later
        ' offset and spacing uses.
        gdBeadSize = (Weld2D.ConfUser.Config.BeadSize / 1000) * Sqrt(2.0)

        ' Both calls write the color straight into the ByRef field.
        oAppl.GetGlobalParameter(ApplicationGlobalConstants.seApplicationGlobalHighlightColor, m_HighlightColor)
        oAppl.GetGlobalParameter(ApplicationGlobalConstants.seApplicationGlobalSelectedColor, m_SelectedElementColor)

        oLinStyls = oDoc.LinearStyles
        m_sOldLinearStyle = oLinStyls.Active

        m_LineStyleSichtbar = STD_LINE_STYLE
        m_LineStyleVerdeckt = STD_HIDDEN_LINE_STYLE

        ' Activating each name is the existence test, since a missing style throws. Hidden is
        ' probed first so that the visible style is the one left active.
        Try
            oLinStyls.Active = m_LineStyleVerdeckt
            oLinStyls.Active = m_LineStyleSichtbar
        Catch ex As Exception
            ' Second attempt with alternative names; if either fails, the inner catch uses the
            ' document's first style for both roles.
            Try
                oLinStyls.Active = "Hidden"
                oLinStyls.Active = "Visible"
                m_LineStyleSichtbar = "Visible"
                m_LineStyleVerdeckt = "Hidden"
            Catch ex2 As Exception
                ' Last resort: visible and hidden share one name, so InitLineStyle clones both
                ' bead styles from the same source.
                oLinStyls.Active = oLinStyls.Item(1).Name
                m_LineStyleSichtbar = oLinStyls.Item(1).Name
                m_LineStyleVerdeckt = m_LineStyleSichtbar
            End Try
        End Try
        ReleaseCOM(oLinStyls)
        ReleaseCOM(oDoc)

    End Sub

    ''' <summary>
    ''' Puts back the style that was active before InitSEEnvironment; InitLineStyle leaves a bead
    ''' style active, so this call is needed to undo it.
    ''' </summary>
    Public Sub RestoreSEEnvironment(ByRef oAppl As SolidEdgeFramework_VALRETIA.Application)
        Dim oDoc As Object
        Dim oLinStyls As LinearStyles

        oDoc = oAppl.ActiveDocument
        oLinStyls = oDoc.LinearStyles
        oLinStyls.Active = m_sOldLinearStyle
        ReleaseCOM(oLinStyls)
        ReleaseCOM(oDoc)
    End Sub

    ''' <summary>
    ''' Final cleanup: deletes every temporary arrow and highlight from the sheet, releases the
    ''' selected element, its view and the units object, and clears the cached points so the next
    ''' selection starts fresh.
    ''' </summary>
    Public Sub ReleaseObjects()
        If Not m_oArrow1 Is Nothing Then
            m_oArrow1.Delete()
            ReleaseCOM(m_oArrow1)
            m_oArrow1 = Nothing
        End If

        If Not m_oArrow2 Is Nothing Then
            m_oArrow2.Delete()
            ReleaseCOM(m_oArrow2)
            m_oArrow2 = Nothing
        End If

        If Not m_oHighlight1 Is Nothing Then
            m_oHighlight1.Delete()
            ReleaseCOM(m_oHighlight1)
            m_oHighlight1 = Nothing
        End If

        If Not m_oHighlight2 Is Nothing Then
            m_oHighlight2.Delete()
            ReleaseCOM(m_oHighlight2)
            m_oHighlight2 = Nothing
        End If

        ReleaseCOM(m_oSelectedObject)
        ReleaseCOM(m_oSelectedView)
        ReleaseCOM(goUom)

        m_pStart = Nothing
        m_pEnd = Nothing
        m_lLine = Nothing
        m_pCenter = Nothing
        m_pSectionEndClick = Nothing
        m_pSectionStartClick = Nothing

        m_pArrowStart1 = Nothing
        m_pArrowEndLeft1 = Nothing
        m_pArrowEndRight1 = Nothing
        m_pArrowStart2 = Nothing
        m_pArrowEndLeft2 = Nothing
        m_pArrowEndRight2 = Nothing

    End Sub

    ''' <summary>
    ''' Removes the preview graphics and drops the selected element, but unlike ReleaseObjects it
    ''' keeps the view reference, the units and the cached points.
    ''' </summary>
    Public Sub DeleteHighlight()

        If Not m_oArrow1 Is Nothing Then
            m_oArrow1.Delete()
            ReleaseCOM(m_oArrow1)
            m_oArrow1 = Nothing
        End If

        If Not m_oArrow2 Is Nothing Then
            m_oArrow2.Delete()
            ReleaseCOM(m_oArrow2)
            m_oArrow2 = Nothing
        End If

        If Not m_oHighlight1 Is Nothing Then
            m_oHighlight1.Delete()
            ReleaseCOM(m_oHighlight1)
            m_oHighlight1 = Nothing
        End If

        If Not m_oHighlight2 Is Nothing Then
            m_oHighlight2.Delete()
            ReleaseCOM(m_oHighlight2)
            m_oHighlight2 = Nothing
        End If

        If Not m_oSelectedObject Is Nothing Then
            ReleaseCOM(m_oSelectedObject)
            m_oSelectedObject = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Given an element, recolors it to the selection color at width 0.0005; given Nothing, removes
    ''' the arrows and the section highlight but leaves m_oHighlight1 in place.
    ''' </summary>
    Public Sub UpdateHighlight(ByRef oAppl As SolidEdgeFramework_VALRETIA.Application, ByRef oObject As Object)
        Dim oStyle As GeometryStyle2d

        If Not oObject Is Nothing Then
            oStyle = oObject.Style
            oStyle.LinearColor = m_SelectedElementColor
            oStyle.Width = 0.0005
        Else
            If Not m_oArrow1 Is Nothing Then
                m_oArrow1.Delete()
                ReleaseCOM(m_oArrow1)
                m_oArrow1 = Nothing
            End If

            If Not m_oArrow2 Is Nothing Then
                m_oArrow2.Delete()
                ReleaseCOM(m_oArrow2)
                m_oArrow2 = Nothing
            End If

            If Not m_oHighlight2 Is Nothing Then
                m_oHighlight2.Delete()
                ReleaseCOM(m_oHighlight2)
                m_oHighlight2 = Nothing
            End If
        End If

    End Sub


    ''' <summary>
    ''' Handles the first click of a partial section: it stores the click, projects it onto the
    ''' element and draws the first arrow across the element there. nMode 1 is the line path; 2 and
    ''' 3 take the circle and arc path.
    ''' </summary>
    Public Sub ShowSectionStart(ByVal nMode As Short, ByRef oDoc As DraftDocument, ByVal dXClick As Double, ByVal dYClick As Double, ByVal FunctionName As String)
        Dim oLine2D1 As Geometry.Line2D = New Geometry.Line2D
        Dim dSin As Double
        Dim dCos As Double
        Dim pClick As New Geometry.Point2D
        Dim pArrowEnd As New Geometry.Point2D
        Dim pDestPoint As New Geometry.Point2D
        Dim oArrows As Lines2d = Nothing
        Dim Sheet As Sheet

        If m_pSectionStartClick Is Nothing Then m_pSectionStartClick = New Geometry.Point2D
        m_pSectionStartClick.x = dXClick
        m_pSectionStartClick.y = dYClick

        If m_bObjectInView Then
            ' For elements inside a drawing view the geometry is in view coordinates, so the sheet
            ' click is converted before it is projected.
            m_oSelectedView.SheetToView(m_pSectionStartClick.x, m_pSectionStartClick.y, pClick.x, pClick.y)
        Else
            pClick.copy(m_pSectionStartClick)
        End If

        ' A second arrow from an earlier section end no longer matches, so it is removed before
        ' the new start is shown.
        If m_oArrow2 IsNot Nothing Then
            m_oArrow2.Delete()
            ReleaseCOM(m_oArrow2)
            m_oArrow2 = Nothing
        End If

        If m_pArrowStart1 Is Nothing Then m_pArrowStart1 = New Geometry.Point2D

        Sheet = oDoc.ActiveSheet
        oArrows = Sheet.Lines2d
        If nMode = 1 Then
            ' The nearest point on the line becomes the section start; copying it into m_pStart
            ' lets ShowSectionEnd and DrawBead measure the section from here.
            m_pArrowStart1.copy(m_lLine.PointOnLineNearestPoint(pClick))
            m_pStart.copy(m_pArrowStart1)
            ' Unit perpendicular at the start point: right end = start − n × size and left end =
            ' start + n × size, so the arrow spans twice the bead size.
            oLine2D1.SetExplicit(m_pArrowStart1, m_lLine.pV.Perpendicular().Normalize())
            m_pArrowEndRight1.x = oLine2D1.pU.x - (oLine2D1.pV.x * gdBeadSize)
            m_pArrowEndRight1.y = oLine2D1.pU.y - (oLine2D1.pV.y * gdBeadSize)
            m_pArrowEndLeft1.x = oLine2D1.pU.x + (oLine2D1.pV.x * gdBeadSize)
            m_pArrowEndLeft1.y = oLine2D1.pU.y + (oLine2D1.pV.y * gdBeadSize)


            ' Points stay in view coordinates and are converted only for drawing; the arrow runs
            ' from the right end to the left end.
            If m_bObjectInView Then
                m_oSelectedView.ViewToSheet(m_pArrowEndLeft1.x, m_pArrowEndLeft1.y, pArrowEnd.x, pArrowEnd.y)
                m_oSelectedView.ViewToSheet(m_pArrowEndRight1.x, m_pArrowEndRight1.y, pDestPoint.x, pDestPoint.y)
                m_oArrow1 = oArrows.AddBy2Points(pDestPoint.x, pDestPoint.y, pArrowEnd.x, pArrowEnd.y)
            Else
                m_oArrow1 = oArrows.AddBy2Points(m_pArrowEndRight1.x, m_pArrowEndRight1.y, _
                       m_pArrowEndLeft1.x, m_pArrowEndLeft1.y)
            End If

        ElseIf (nMode = 3) Or (nMode = 2) Then
            ' The click angle about the center fixes where on the circle the section starts. The
            ' arrow is radial, with the right end outward at radius + size and the left end inward
            ' at radius − size; for r 0.05 and size 0.0028 these lie at 0.0528 and 0.0472 from the
            ' center.
            m_dSectionStartAngle = m_pCenter.LineAngle(pClick)
            dSin = Sin(m_dSectionStartAngle)
            dCos = Cos(m_dSectionStartAngle)
            m_pArrowStart1.x = m_pCenter.x + (dCos * m_dCircleRadius)
            m_pArrowStart1.y = m_pCenter.y + (dSin * m_dCircleRadius)

            m_pArrowEndRight1.x = m_pCenter.x + (dCos * (m_dCircleRadius + gdBeadSize))
            m_pArrowEndRight1.y = m_pCenter.y + (dSin * (m_dCircleRadius + gdBeadSize))
            m_pArrowEndLeft1.x = m_pCenter.x + (dCos * (m_dCircleRadius - gdBeadSize))
            m_pArrowEndLeft1.y = m_pCenter.y + (dSin * (m_dCircleRadius - gdBeadSize))

            If m_bObjectInView Then
                m_oSelectedView.ViewToSheet(m_pArrowEndLeft1.x, m_pArrowEndLeft1.y, pArrowEnd.x, pArrowEnd.y)
                m_oSelectedView.ViewToSheet(m_pArrowEndRight1.x, m_pArrowEndRight1.y, pDestPoint.x, pDestPoint.y)
                m_oArrow1 = oArrows.AddBy2Points(pDestPoint.x, pDestPoint.y, pArrowEnd.x, pArrowEnd.y)
            Else
                m_oArrow1 = oArrows.AddBy2Points(m_pArrowEndRight1.x, m_pArrowEndRight1.y, _
                       m_pArrowEndLeft1.x, m_pArrowEndLeft1.y)
            End If

        End If

        ' Color and width mark the arrow as preview graphics; the style, lines collection and
        ' sheet are released at once because only the arrow object is kept.
        Dim oStyle As GeometryStyle2d = m_oArrow1.Style
        oStyle.LinearColor = m_HighlightColor
        oStyle.Width = 0.0005
        oLine2D1 = Nothing
        pClick = Nothing
        pArrowEnd = Nothing
        pDestPoint = Nothing
        ReleaseCOM(oStyle)
        ReleaseCOM(oArrows)
        ReleaseCOM(Sheet)
    End Sub

    ''' <summary>
    ''' Handles the second click as a mirror of ShowSectionStart. For lines it rebuilds the helper
    ''' line through both section ends and recomputes both arrow sets from it. For circles and arcs
    ''' it only stores the end angle and arrow points, and ShowDirection draws from them.
    ''' </summary>
    Public Sub ShowSectionEnd(ByVal nMode As Short, ByRef oDoc As DraftDocument, ByVal dXClick As Double, ByVal dYClick As Double, ByVal FunctionName As String)
        Dim oLine2D1 As Geometry.Line2D = New Geometry.Line2D
        Dim dSin As Double, dCos As Double
        Dim pClick As New Geometry.Point2D
        Dim pArrowEnd As New Geometry.Point2D
        Dim pDestPoint As New Geometry.Point2D
        Dim oArrows As Lines2d = Nothing
        Dim oStyle As GeometryStyle2d = Nothing
        Dim Sheet As Sheet

        If m_pSectionEndClick Is Nothing Then m_pSectionEndClick = New Geometry.Point2D
        m_pSectionEndClick.x = dXClick
        m_pSectionEndClick.y = dYClick

        If m_bObjectInView Then
            m_oSelectedView.SheetToView(m_pSectionEndClick.x, m_pSectionEndClick.y, pClick.x, pClick.y)
        Else
            pClick.copy(m_pSectionEndClick)
        End If

        ' Second-end points are created on demand, because a line selection does not create them
        ' in GetSelectedObject.
        If m_pArrowStart2 Is Nothing Then m_pArrowStart2 = New Geometry.Point2D
        If m_pArrowEndRight2 Is Nothing Then m_pArrowEndRight2 = New Geometry.Point2D
        If m_pArrowEndLeft2 Is Nothing Then m_pArrowEndLeft2 = New Geometry.Point2D

        Sheet = oDoc.ActiveSheet
        oArrows = Sheet.Lines2d
        If nMode = 1 Then
            m_pArrowStart2.copy(m_lLine.PointOnLineNearestPoint(pClick))
            m_pEnd.copy(m_pArrowStart2)
            ' m_dLineAngle is the direction UpdateDirection compares the cursor against, so it
            ' must follow the section and not the original line.
            m_dLineAngle = m_pStart.LineAngle(m_pEnd)
            m_lLine.ThroughTwoPoints(m_pStart, m_pEnd)

            '1st bead direction
            oLine2D1.SetExplicit(m_pArrowStart1, m_lLine.pV.Perpendicular().Normalize())
            ' Both arrow sets use the same perpendicular of the rebuilt line, so side 1 and side 2
            ' refer to the same side of the element at both section ends.
            m_pArrowEndRight1.x = oLine2D1.pU.x - (oLine2D1.pV.x * gdBeadSize)
            m_pArrowEndRight1.y = oLine2D1.pU.y - (oLine2D1.pV.y * gdBeadSize)
            m_pArrowEndLeft1.x = oLine2D1.pU.x + (oLine2D1.pV.x * gdBeadSize)
            m_pArrowEndLeft1.y = oLine2D1.pU.y + (oLine2D1.pV.y * gdBeadSize)

            '2nd bead direction
            oLine2D1.SetExplicit(m_pArrowStart2, m_lLine.pV.Perpendicular().Normalize())
            m_pArrowEndRight2.x = oLine2D1.pU.x - (oLine2D1.pV.x * gdBeadSize)
            m_pArrowEndRight2.y = oLine2D1.pU.y - (oLine2D1.pV.y * gdBeadSize)
            m_pArrowEndLeft2.x = oLine2D1.pU.x + (oLine2D1.pV.x * gdBeadSize)
            m_pArrowEndLeft2.y = oLine2D1.pU.y + (oLine2D1.pV.y * gdBeadSize)

            If m_bObjectInView Then
                m_oSelectedView.ViewToSheet(m_pArrowEndLeft2.x, m_pArrowEndLeft2.y, pArrowEnd.x, pArrowEnd.y)
                m_oSelectedView.ViewToSheet(m_pArrowEndRight2.x, m_pArrowEndRight2.y, pDestPoint.x, pDestPoint.y)
                m_oArrow2 = oArrows.AddBy2Points(pDestPoint.x, pDestPoint.y, pArrowEnd.x, pArrowEnd.y)
            Else
                m_oArrow2 = oArrows.AddBy2Points(m_pArrowEndRight2.x, m_pArrowEndRight2.y, _
                       m_pArrowEndLeft2.x, m_pArrowEndLeft2.y)
            End If

        ElseIf (nMode = 3) Or (nMode = 2) Then
            ' Only the angle and points are stored here; no arrow is added on this path.
            m_dSectionEndAngle = m_pCenter.LineAngle(pClick)
            dSin = Sin(m_dSectionEndAngle)
            dCos = Cos(m_dSectionEndAngle)

            m_pArrowStart2.x = m_pCenter.x + (dCos * m_dCircleRadius)
            m_pArrowStart2.y = m_pCenter.y + (dSin * m_dCircleRadius)

            m_pArrowEndRight2.x = m_pCenter.x + (dCos * (m_dCircleRadius + gdBeadSize))
            m_pArrowEndRight2.y = m_pCenter.y + (dSin * (m_dCircleRadius + gdBeadSize))
            m_pArrowEndLeft2.x = m_pCenter.x + (dCos * (m_dCircleRadius - gdBeadSize))
            m_pArrowEndLeft2.y = m_pCenter.y + (dSin * (m_dCircleRadius - gdBeadSize))

        End If

        oLine2D1 = Nothing
        pClick = Nothing
        pArrowEnd = Nothing
        pDestPoint = Nothing

        ReleaseCOM(oStyle)
        ReleaseCOM(oArrows)
        ReleaseCOM(Sheet)
    End Sub

    ''' <summary>
    ''' Classifies the cursor position against the element to choose the bead side, then redraws the
    ''' preview for that side.
    ''' </summary>
    Public Sub UpdateDirection(ByVal oDoc As DraftDocument, ByVal dXClick As Double, ByVal dYClick As Double, ByVal FunctionName As String)
        Dim pClick As New Geometry.Point2D

        If m_bObjectInView Then
            m_oSelectedView.SheetToView(dXClick, dYClick, pClick.x, pClick.y)
        Else
            pClick.x = dXClick
            pClick.y = dYClick
        End If

        Select Case gSelectedObjectType
            Case DrawMode.MODE_LINE

                ' The tolerance is raised to half the bead size only for this test and reset to 0
                ' right after, so other comparisons keep their exact behavior. Example: a size of
                ' 0.0028 gives a margin of 0.0014.
                Geometry.GeometryBase.CompTolerance = (gdBeadSize / 2.0)
                m_nBeadSide = m_pStart.PointPositonToVectorAngle(pClick, m_dLineAngle)
                Geometry.GeometryBase.CompTolerance = 0

            Case DrawMode.MODE_CIRCLE, DrawMode.MODE_ARC
                Geometry.GeometryBase.CompTolerance = (gdBeadSize / 2.0)
                m_nBeadSide = m_pCenter.PointPositionToCircle(pClick, m_dCircleRadius)
                Geometry.GeometryBase.CompTolerance = 0

        End Select

        ShowDirection(oDoc, m_nBeadSide, FunctionName)
        pClick = Nothing
    End Sub

    ''' <summary>
    ''' Draws or moves the side preview: one arrow for a whole line or circle, and for partial
    ''' sections and arcs an arrow at each end plus a highlight along the chosen side between them.
    ''' Cached view points are converted to sheet points first, and existing arrows are moved rather
    ''' than recreated.
    ''' </summary>
    Private Sub ShowDirection(ByRef oDoc As DraftDocument, ByRef nSide As Short, ByVal FunctionName As String)
        Dim pArrowStart1 As New Geometry.Point2D
        Dim pArrowStart2 As New Geometry.Point2D
        Dim pArrowLeft1 As New Geometry.Point2D
        Dim pArrowLeft2 As New Geometry.Point2D
        Dim pArrowRight1 As New Geometry.Point2D
        Dim pArrowRight2 As New Geometry.Point2D
        Dim pHighLight1 As New Geometry.Point2D
        Dim pHighLight2 As New Geometry.Point2D
        Dim pCircleCenter As New Geometry.Point2D
        Dim nRadius As Double
        Dim dScaledBeadSize As Double
        Dim Sheet As Sheet = Nothing
        Dim oArrows As Lines2d = Nothing
        Dim oHLArcs As Arcs2d = Nothing
        Dim oStyle As GeometryStyle2d = Nothing

        'Der Pfeil
        If m_bObjectInView Then
            m_oSelectedView.ViewToSheet(m_pArrowStart1.x, m_pArrowStart1.y, pArrowStart1.x, pArrowStart1.y)
            ' Second-end points exist only after a section end or an arc selection; otherwise the
            ' local copies stay as they were created.
            If Not m_pArrowStart2 Is Nothing Then
                m_oSelectedView.ViewToSheet(m_pArrowStart2.x, m_pArrowStart2.y, pArrowStart2.x, pArrowStart2.y)
            End If
            m_oSelectedView.ViewToSheet(m_pArrowEndLeft1.x, m_pArrowEndLeft1.y, pArrowLeft1.x, pArrowLeft1.y)
            If Not m_pArrowEndLeft2 Is Nothing Then
                m_oSelectedView.ViewToSheet(m_pArrowEndLeft2.x, m_pArrowEndLeft2.y, pArrowLeft2.x, pArrowLeft2.y)
            End If

            m_oSelectedView.ViewToSheet(m_pArrowEndRight1.x, m_pArrowEndRight1.y, pArrowRight1.x, pArrowRight1.y)
            If Not m_pArrowEndRight2 Is Nothing Then
                m_oSelectedView.ViewToSheet(m_pArrowEndRight2.x, m_pArrowEndRight2.y, pArrowRight2.x, pArrowRight2.y)
            End If
            If Not m_pCenter Is Nothing Then
                m_oSelectedView.ViewToSheet(m_pCenter.x, m_pCenter.y, pCircleCenter.x, pCircleCenter.y)
            End If
        Else
            pArrowStart1.copy(m_pArrowStart1)
            If m_pArrowStart2 IsNot Nothing Then pArrowStart2.copy(m_pArrowStart2)
            pArrowLeft1.copy(m_pArrowEndLeft1)
            If m_pArrowEndLeft2 IsNot Nothing Then pArrowLeft2.copy(m_pArrowEndLeft2)
            pArrowRight1.copy(m_pArrowEndRight1)
            If m_pArrowEndRight2 IsNot Nothing Then pArrowRight2.copy(m_pArrowEndRight2)
            If m_pCenter IsNot Nothing Then pCircleCenter.copy(m_pCenter)
        End If

        ' From here on a runtime error only skips its statement, so a missing second arrow or
        ' highlight does not stop the rest of the drawing.
        On Error Resume Next

        ' The highlight radius starts at the element radius on the sheet, and the side cases below
        ' shift it by one scaled bead size.
        nRadius = m_dScaledRadius

        If m_bObjectInView Then
            ' The bead size is scaled like the radius, so sheet highlight offsets match the
            ' view-space arrows.
            dScaledBeadSize = gdBeadSize * m_oSelectedView.ScaleFactor
        Else
            dScaledBeadSize = gdBeadSize
        End If

        Sheet = oDoc.ActiveSheet
        oArrows = Sheet.Lines2d
        If m_oArrow1 Is Nothing Then
            ' Partial sections and arcs get two arrows: side 1 ends them on the left points, side
            ' 2 on the right points, and side 3 spans left to right at each end.
            If (DoPartial Or (gSelectedObjectType = DrawMode.MODE_ARC)) Then
                Select Case nSide
                    Case 1
                        m_oArrow1 = oArrows.AddBy2Points(pArrowStart1.x, pArrowStart1.y, pArrowLeft1.x, pArrowLeft1.y)
                        m_oArrow2 = oArrows.AddBy2Points(pArrowStart2.x, pArrowStart2.y, pArrowLeft2.x, pArrowLeft2.y)
                        pHighLight1.copy(pArrowLeft1)
                        pHighLight2.copy(pArrowLeft2)
                        nRadius = m_dScaledRadius + dScaledBeadSize
                    Case 2
                        m_oArrow1 = oArrows.AddBy2Points(pArrowStart1.x, pArrowStart1.y, pArrowRight1.x, pArrowRight1.y)
                        m_oArrow2 = oArrows.AddBy2Points(pArrowStart2.x, pArrowStart2.y, pArrowRight2.x, pArrowRight2.y)
                        pHighLight1.copy(pArrowRight1)
                        pHighLight2.copy(pArrowRight2)
                        nRadius = m_dScaledRadius - dScaledBeadSize
                    Case 3
                        m_oArrow1 = oArrows.AddBy2Points(pArrowLeft1.x, pArrowLeft1.y, pArrowRight1.x, pArrowRight1.y)
                        m_oArrow2 = oArrows.AddBy2Points(pArrowLeft2.x, pArrowLeft2.y, pArrowRight2.x, pArrowRight2.y)
                        ' On a line, side 3 highlights from the first left end to the second right
                        ' end; on circles and arcs it sits on the element radius between the two
                        ' start points.
                        If gSelectedObjectType = DrawMode.MODE_LINE Then
                            pHighLight1.copy(pArrowLeft1)
                            pHighLight2.copy(pArrowRight2)
                        Else
                            nRadius = m_dScaledRadius
                            pHighLight1.copy(pArrowStart1)
                            pHighLight2.copy(pArrowStart2)
                        End If
                End Select
                oStyle = m_oArrow1.Style
                oStyle.LinearColor = m_HighlightColor
                oStyle.Width = 0.0005
                ReleaseCOM(oStyle)
                oStyle = m_oArrow2.Style
                oStyle.LinearColor = m_HighlightColor
                oStyle.Width = 0.0005
                ReleaseCOM(oStyle)
            Else
                Select Case nSide
                    Case 1
                        m_oArrow1 = oArrows.AddBy2Points(pArrowStart1.x, pArrowStart1.y, pArrowLeft1.x, pArrowLeft1.y)
                    Case 2
                        m_oArrow1 = oArrows.AddBy2Points(pArrowStart1.x, pArrowStart1.y, pArrowRight1.x, pArrowRight1.y)
                    Case 3
                        m_oArrow1 = oArrows.AddBy2Points(pArrowLeft1.x, pArrowLeft1.y, pArrowRight1.x, pArrowRight1.y)
                End Select
                oStyle = m_oArrow1.Style
                oStyle.LinearColor = m_HighlightColor
                oStyle.Width = 0.0005
                ReleaseCOM(oStyle)
            End If
        Else
            ' Existing arrows are only moved, so the same sheet objects are kept while the cursor
            ' moves.
            If (DoPartial Or (gSelectedObjectType = DrawMode.MODE_ARC)) Then
                Select Case nSide
                    Case 1
                        m_oArrow1.SetStartPoint(pArrowStart1.x, pArrowStart1.y)
                        m_oArrow2.SetStartPoint(pArrowStart2.x, pArrowStart2.y)
                        m_oArrow1.SetEndPoint(pArrowLeft1.x, pArrowLeft1.y)
                        m_oArrow2.SetEndPoint(pArrowLeft2.x, pArrowLeft2.y)
                        pHighLight1.copy(pArrowLeft1)
                        pHighLight2.copy(pArrowLeft2)
                        nRadius = m_dScaledRadius - dScaledBeadSize
                    Case 2
                        m_oArrow1.SetStartPoint(pArrowStart1.x, pArrowStart1.y)
                        m_oArrow2.SetStartPoint(pArrowStart2.x, pArrowStart2.y)
                        m_oArrow1.SetEndPoint(pArrowRight1.x, pArrowRight1.y)
                        m_oArrow2.SetEndPoint(pArrowRight2.x, pArrowRight2.y)
                        pHighLight1.copy(pArrowRight1)
                        pHighLight2.copy(pArrowRight2)
                        nRadius = m_dScaledRadius + dScaledBeadSize
                    Case 3
                        m_oArrow1.SetStartPoint(pArrowRight1.x, pArrowRight1.y)
                        m_oArrow2.SetStartPoint(pArrowRight2.x, pArrowRight2.y)
                        m_oArrow1.SetEndPoint(pArrowLeft1.x, pArrowLeft1.y)
                        m_oArrow2.SetEndPoint(pArrowLeft2.x, pArrowLeft2.y)
                        If gSelectedObjectType = DrawMode.MODE_LINE Then
                            pHighLight1.copy(pArrowLeft1)
                            pHighLight2.copy(pArrowRight2)
                        Else
                            nRadius = m_dScaledRadius
                            pHighLight1.copy(pArrowStart1)
                            pHighLight2.copy(pArrowStart2)
                        End If
                End Select
            Else
                Select Case nSide
                    Case 1
                        m_oArrow1.SetStartPoint(pArrowStart1.x, pArrowStart1.y)
                        m_oArrow1.SetEndPoint(pArrowLeft1.x, pArrowLeft1.y)
                    Case 2
                        m_oArrow1.SetStartPoint(pArrowStart1.x, pArrowStart1.y)
                        m_oArrow1.SetEndPoint(pArrowRight1.x, pArrowRight1.y)
                    Case 3
                        m_oArrow1.SetStartPoint(pArrowLeft1.x, pArrowLeft1.y)
                        m_oArrow1.SetEndPoint(pArrowRight1.x, pArrowRight1.y)
                End Select
            End If
        End If

        ' The section highlight is built once and then adjusted: a line gets new end points, and
        ' an arc gets only a new radius because its angular span does not depend on the side.
        If (DoPartial Or (gSelectedObjectType = DrawMode.MODE_ARC)) Then
            If m_oHighlight2 Is Nothing Then
                Select Case gSelectedObjectType
                    Case DrawMode.MODE_LINE
                        m_oHighlight2 = oArrows.AddBy2Points(pHighLight1.x, pHighLight1.y, pHighLight2.x, pHighLight2.y)

                    Case DrawMode.MODE_ARC, DrawMode.MODE_CIRCLE
                        Dim dStart As Double
                        Dim dEnd As Double
                        Dim dSweep As Double
                        oHLArcs = Sheet.Arcs2d

                        ' Partial arcs clamp the click angles into the arc, partial circles use
                        ' them as clicked, and whole arcs use the arc's own interval.
                        dStart = 0
                        dEnd = 0
                        If DoPartial Then
                            If (gSelectedObjectType = DrawMode.MODE_ARC) Then
                                'Project click sections to arc area
                                dStart = ForceInsideArcInterval(m_dSectionStartAngle, m_dArcStartAngle, m_dArcEndAngle)
                                dEnd = ForceInsideArcInterval(m_dSectionEndAngle, m_dArcStartAngle, m_dArcEndAngle)
                            Else
                                'CIRCLE: Take sections as is
                                dStart = m_dSectionStartAngle
                                dEnd = m_dSectionEndAngle
                            End If
                        Else
                            dStart = m_dArcStartAngle
                            dEnd = m_dArcEndAngle
                        End If
                        ' A sweep under 1e-8 rad means both ends coincide; Exit Select then leaves
                        ' m_oHighlight2 unset, which the Nothing check below allows for.
                        dSweep = dEnd - dStart

                        ' For a circle the arc is added from the second point to the first; for an
                        ' arc the end order follows the sign of the sweep.
                        If (gSelectedObjectType = DrawMode.MODE_CIRCLE) Then
                            If (Abs(dSweep) < 0.00000001) Then Exit Select
                            m_oHighlight2 = oHLArcs.AddByCenterStartEnd(pCircleCenter.x, pCircleCenter.y, _
                                pHighLight2.x, pHighLight2.y, _
                                pHighLight1.x, pHighLight1.y)
                        Else
                            If (Abs(dSweep) < 0.00000001) Then Exit Select
                            If dSweep > 0 Then
                                m_oHighlight2 = oHLArcs.AddByCenterStartEnd(pCircleCenter.x, pCircleCenter.y, _
                                    pHighLight1.x, pHighLight1.y, _
                                    pHighLight2.x, pHighLight2.y)
                            Else
                                m_oHighlight2 = oHLArcs.AddByCenterStartEnd(pCircleCenter.x, pCircleCenter.y, _
                                    pHighLight2.x, pHighLight2.y, _
                                    pHighLight1.x, pHighLight1.y)
                            End If
                        End If
                End Select
                If Not m_oHighlight2 Is Nothing Then
                    oStyle = m_oHighlight2.Style
                    oStyle.LinearColor = m_HighlightColor
                    oStyle.Width = 0.0005
                    ReleaseCOM(oStyle)
                End If
            Else
                Select Case gSelectedObjectType
                    Case DrawMode.MODE_LINE
                        m_oHighlight2.SetStartPoint(pHighLight1.x, pHighLight1.y)
                        m_oHighlight2.SetEndPoint(pHighLight2.x, pHighLight2.y)

                    Case DrawMode.MODE_ARC, DrawMode.MODE_CIRCLE
                        ' Only the radius changes, so the highlight arc keeps its center and
                        ' angles while it moves to the side's offset.
                        m_oHighlight2.Radius = nRadius

                End Select
            End If
        End If

        pArrowStart1 = Nothing
        pArrowStart2 = Nothing
        pArrowLeft1 = Nothing
        pArrowLeft2 = Nothing
        pArrowRight1 = Nothing
        pArrowRight2 = Nothing
        pCircleCenter = Nothing
        pHighLight1 = Nothing
        pHighLight2 = Nothing
        ReleaseCOM(oStyle)
        ReleaseCOM(oArrows)
        ReleaseCOM(oHLArcs)
        ReleaseCOM(Sheet)
    End Sub

    ''' <summary>
    ''' Checks the pick and caches everything the preview and DrawBead need: element, view, type,
    ''' length, bead count, anchor points and a selection-colored copy on the sheet. Returns False
    ''' when the pick is not a supported element, is an arc of an existing bead group, or its length
    ''' yields no beads.
    ''' </summary>
    Public Function GetSelectedObject(ByRef oDraftDoc As DraftDocument, ByRef oIn As Object, ByVal FunctionName As String) As Boolean
        Dim oType As SolidEdgeFramework_VALRETIA.ObjectType
        Dim objTemp As Object
        Dim Start2D As Geometry.Point2D
        Dim End2D As Geometry.Point2D
        Dim Center2d As Geometry.Point2D
        Dim pSwap As New Geometry.Point2D
        Dim pDestPoint As Geometry.Point2D
        Dim oSheet As Sheet = Nothing
        Dim oLineHL As Lines2d = Nothing
        Dim oArcHL As Arcs2d = Nothing
        Dim oCircHL As Circles2d = Nothing
        Dim oStyleHl As GeometryStyle2d = Nothing

        'HighlightObjekt löschen
        ReleaseCOM(m_oSelectedObject)
        ReleaseCOM(m_oSelectedView)
        m_oSelectedObject = Nothing
        m_oSelectedView = Nothing
        ' All selection state is reset first, so a rejected pick never leaves a previous element
        ' active.
        GetSelectedObject = False
        m_bObjectInView = False
        gSelectedObjectType = DrawMode.MODE_NONE

        ' Late-bound property reads below may fail on unsupported objects; such errors are
        ' skipped, and the empty-selection check further down then ends the function.
        On Error Resume Next

        'Auswahl gefangen
        'Objekt ist Weldbead-Group?
        oType = oIn.GetType.InvokeMember("Type", _
                                         Reflection.BindingFlags.GetProperty, _
                                         Nothing, _
                                         oIn, _
                                         Nothing)
        ' Type is read through reflection on the COM object; the cases use the codes that the
        ' inline comments label as arc, circle, line and their view-bound forms.
        Select Case oType
            Case -1654322688 'Bogen
                ' Arcs already grouped as beads are not accepted, so beads are not placed on
                ' beads.
                If Not IsArcInBeadGroup(TryCast(oIn, Arc2d)) Then
                    m_oSelectedObject = oIn
                    m_bObjectInView = False
                End If

            Case -1876241792, 760091584 'Kreis, Linie
                m_oSelectedObject = oIn
                m_bObjectInView = False

            ' The view is stored here and m_bObjectInView is set, so view-to-sheet
            ' conversion is applied to this element.
            Case -2074243498, -1804156302, 877758166 'Kreis, Bogen, Linie mit Zeichenansicht
                m_oSelectedObject = oIn
                m_bObjectInView = True
                ' For these types the view reference comes from the element itself.
                m_oSelectedView = m_oSelectedObject.DrawingView

            ' A wrapper around an element inside a drawing view: its inner object is checked, and
            ' the wrapper's immediate parent becomes the view for coordinate conversion.
            Case -768828720 'Element innerhalb einer Zeichenansicht
                objTemp = oIn.object
                oType = objTemp.GetType.InvokeMember("Type", _
                                                 Reflection.BindingFlags.GetProperty, _
                                                 Nothing, _
                                                 objTemp, _
                                                 Nothing)
                Select Case oType
                    Case -2074243498, -1876241792, -1804156302, -1654322688, 760091584, 877758166

                        If oType = -1654322688 Then
                            If Not IsArcInBeadGroup(TryCast(oIn.object, Arc2d)) Then
                                m_bObjectInView = True
                            End If
                        Else
                            m_bObjectInView = True
                        End If

                End Select

                If m_bObjectInView = True Then
                    m_oSelectedObject = oIn.Object
                    m_oSelectedView = oIn.ImmediateParent
                End If

                ' Only the temporary reference used for the type test is released; the kept
                ' reference is fetched again through oIn.Object.
                ReleaseCOM(objTemp)


        End Select
        'Unterstützte Objekte?
        If m_oSelectedObject Is Nothing Then Exit Function
        'Unterstützte Objekte haben eine gültige Größe?
        oSheet = oDraftDoc.ActiveSheet
        ' The type is re-read from the element actually kept, so direct and wrapped picks reach
        ' one switch.
        oType = m_oSelectedObject.GetType.InvokeMember("Type", _
                                     Reflection.BindingFlags.GetProperty, _
                                     Nothing, _
                                     m_oSelectedObject, _
                                     Nothing)

        ' Length comes from Length for lines, Circumference for circles and sweep × radius for
        ' arcs. A bead count of 0 means GetBeadArcCount has already shown a message, and the pick
        ' is refused.
        Select Case oType
            Case 760091584, 877758166 'Linie
                gSelectedObjectType = DrawMode.MODE_LINE
                m_LineLenght = m_oSelectedObject.Length
                m_BeadCount = GetBeadArcCount(gSelectedObjectType, m_LineLenght, gdBeadSize, FunctionName)
                If m_BeadCount = 0 Then ReleaseCOM(oSheet) : Exit Function
                GetSelectedObject = True
                If m_pStart Is Nothing Then m_pStart = New Geometry.Point2D
                If m_pEnd Is Nothing Then m_pEnd = New Geometry.Point2D
                m_oSelectedObject.GetStartPoint(m_pStart.x, m_pStart.y)
                m_oSelectedObject.GetEndPoint(m_pEnd.x, m_pEnd.y)


                m_dLineAngle = m_pStart.LineAngle(m_pEnd)

                ' A line's arrow anchor is its midpoint, with the arrow ends one bead size on
                ' either side along the unit perpendicular.
                m_pArrowStart1 = m_pStart.LinearInterpolatedVector(m_pEnd, 0.5)
                m_lLine = New Geometry.Line2D(m_pStart, m_pEnd)
                pDestPoint = m_lLine.pV.Perpendicular().Normalize()
                m_pArrowEndRight1 = New Geometry.Point2D(m_pArrowStart1.x - (pDestPoint.x * gdBeadSize), m_pArrowStart1.y - (pDestPoint.y * gdBeadSize))
                m_pArrowEndLeft1 = New Geometry.Point2D(m_pArrowStart1.x + (pDestPoint.x * gdBeadSize), m_pArrowStart1.y + (pDestPoint.y * gdBeadSize))

                Start2D = New Geometry.Point2D
                End2D = New Geometry.Point2D
                If m_bObjectInView Then
                    m_oSelectedView.ViewToSheet(m_pStart.x, m_pStart.y, Start2D.x, Start2D.y)
                    m_oSelectedView.ViewToSheet(m_pEnd.x, m_pEnd.y, End2D.x, End2D.y)
                Else
                    Start2D.copy(m_pStart)
                    End2D.copy(m_pEnd)
                End If

                ' A highlight copy is added only when none exists; it is drawn in sheet
                ' coordinates, hence the conversion just above.
                If m_oHighlight1 Is Nothing Then
                    oLineHL = oSheet.Lines2d
                    m_oHighlight1 = oLineHL.AddBy2Points(Start2D.x, Start2D.y, End2D.x, End2D.y)
                    oStyleHl = m_oHighlight1.Style
                    oStyleHl.LinearColor = m_SelectedElementColor
                    oStyleHl.Width = 0.0005
                End If

            Case -2074243498, -1876241792 'Kreis
                gSelectedObjectType = DrawMode.MODE_CIRCLE
                m_LineLenght = m_oSelectedObject.Circumference
                m_BeadCount = GetBeadArcCount(gSelectedObjectType, m_LineLenght, gdBeadSize, FunctionName)
                If m_BeadCount = 0 Then ReleaseCOM(oSheet) : Exit Function
                GetSelectedObject = True
                If m_pCenter Is Nothing Then m_pCenter = New Geometry.Point2D
                m_oSelectedObject.GetCenterPoint(m_pCenter.x, m_pCenter.y)
                m_dCircleRadius = m_oSelectedObject.Radius

                'nur relevant im Fall aller 8 möglichen Sichten
                m_pArrowStart1 = New Geometry.Point2D((m_pCenter.x + (Sin(PI / 4) * m_dCircleRadius)), _
                                                      m_pCenter.y + (Cos(PI / 4) * m_dCircleRadius))
                ' The anchor sits at 45°: sin and cos of π/4 are both about 0.7071, so it lies at
                ' center + 0.7071·r in x and y, and the arrow runs along the radial line through
                ' it.
                m_lLine = New Geometry.Line2D(m_pCenter, m_pArrowStart1)
                pDestPoint = New Geometry.Point2D(m_lLine.pV)
                m_pArrowEndRight1 = New Geometry.Point2D((m_pArrowStart1.x + (pDestPoint.x * gdBeadSize)), _
                                                         m_pArrowStart1.y + (pDestPoint.y * gdBeadSize))
                m_pArrowEndLeft1 = New Geometry.Point2D((m_pArrowStart1.x - (pDestPoint.x * gdBeadSize)), _
                                                        m_pArrowStart1.y - (pDestPoint.y * gdBeadSize))
                Center2d = New Geometry.Point2D
                If m_bObjectInView Then
                    m_oSelectedView.ViewToSheet(m_pCenter.x, m_pCenter.y, Center2d.x, Center2d.y)
                    ' The radius is scaled by the view's scale factor so the sheet copy matches
                    ' the view; for example r 0.05 at scale 0.5 is drawn as 0.025.
                    m_dScaledRadius = m_dCircleRadius * m_oSelectedView.ScaleFactor
                Else
                    Center2d.copy(m_pCenter)
                    m_dScaledRadius = m_dCircleRadius
                End If

                If m_oHighlight1 Is Nothing Then
                    oCircHL = oSheet.Circles2d
                    m_oHighlight1 = oCircHL.AddByCenterRadius(Center2d.x, Center2d.y, m_dScaledRadius)
                    oStyleHl = m_oHighlight1.Style
                    oStyleHl.LinearColor = m_SelectedElementColor
                    oStyleHl.Width = 0.0005
                End If

            Case -1804156302, -1654322688 'Bogen
                gSelectedObjectType = DrawMode.MODE_ARC
                m_dCircleRadius = m_oSelectedObject.Radius
                ' Arc length = sweep × radius, for example π/2 × 0.05 ≈ 0.0785.
                m_LineLenght = m_oSelectedObject.SweepAngle * m_dCircleRadius
                m_BeadCount = GetBeadArcCount(gSelectedObjectType, m_LineLenght, gdBeadSize, FunctionName)
                If m_BeadCount = 0 Then ReleaseCOM(oSheet) : Exit Function
                GetSelectedObject = True
                If m_pCenter Is Nothing Then m_pCenter = New Geometry.Point2D
                If m_pStart Is Nothing Then m_pStart = New Geometry.Point2D
                If m_pEnd Is Nothing Then m_pEnd = New Geometry.Point2D
                m_oSelectedObject.GetCenterPoint(m_pCenter.x, m_pCenter.y)
                m_oSelectedObject.GetStartPoint(m_pStart.x, m_pStart.y)
                m_oSelectedObject.GetEndPoint(m_pEnd.x, m_pEnd.y)
                m_dArcStartAngle = m_oSelectedObject.StartAngle

                ' Orientation 0 swaps start and end and derives the start angle as end − sweep, so
                ' m_dArcStartAngle is below m_dArcEndAngle on both branches.
                If m_oSelectedObject.Orientation = CType(0, SolidEdgeConstants_VALRETIA.Geom2dOrientationConstants) Then
                    pSwap.copy(m_pStart)
                    m_pStart.copy(m_pEnd)
                    m_pEnd.copy(pSwap)
                    m_dArcEndAngle = m_dArcStartAngle
                    m_dArcStartAngle = m_dArcEndAngle - m_oSelectedObject.SweepAngle
                Else
                    m_dArcEndAngle = m_dArcStartAngle + m_oSelectedObject.SweepAngle
                    ' An end past 2π shifts both angles down by 2π to keep one continuous
                    ' interval; start 5.5 with sweep 1.5 becomes −0.783 to 0.717.
                    If m_dArcEndAngle > 2 * PI Then
                        m_dArcStartAngle -= 2 * PI
                        m_dArcEndAngle -= 2 * PI
                    End If
                End If
                ' Section angles start as the whole arc, so a preview without clicked section ends
                ' covers the full arc.
                m_dSectionStartAngle = m_dArcStartAngle
                m_dSectionEndAngle = m_dArcEndAngle

                ' Arc arrows sit at both arc ends and run radially, so arcs preview two arrows
                ' just as partial sections do.
                m_pArrowStart1 = New Geometry.Point2D(m_pStart)
                m_pArrowStart2 = New Geometry.Point2D(m_pEnd)
                m_lLine = New Geometry.Line2D(m_pCenter, m_pArrowStart1)
                pDestPoint = New Geometry.Point2D(m_lLine.pV)
                m_pArrowEndRight1 = New Geometry.Point2D((m_pArrowStart1.x + (pDestPoint.x * gdBeadSize)), _
                                                         m_pArrowStart1.y + (pDestPoint.y * gdBeadSize))
                m_pArrowEndLeft1 = New Geometry.Point2D((m_pArrowStart1.x - (pDestPoint.x * gdBeadSize)), _
                                                        m_pArrowStart1.y - (pDestPoint.y * gdBeadSize))
                m_lLine.ThroughTwoPoints(m_pCenter, m_pArrowStart2)
                pDestPoint.copy(m_lLine.pV)
                m_pArrowEndRight2 = New Geometry.Point2D((m_pArrowStart2.x + (pDestPoint.x * gdBeadSize)), _
                                                         m_pArrowStart2.y + (pDestPoint.y * gdBeadSize))
                m_pArrowEndLeft2 = New Geometry.Point2D((m_pArrowStart2.x - (pDestPoint.x * gdBeadSize)), _
                                                        m_pArrowStart2.y - (pDestPoint.y * gdBeadSize))

                Center2d = New Geometry.Point2D
                Start2D = New Geometry.Point2D
                End2D = New Geometry.Point2D
                If m_bObjectInView Then
                    m_oSelectedView.ViewToSheet(m_pCenter.x, m_pCenter.y, Center2d.x, Center2d.y)
                    m_oSelectedView.ViewToSheet(m_pStart.x, m_pStart.y, Start2D.x, Start2D.y)
                    m_oSelectedView.ViewToSheet(m_pEnd.x, m_pEnd.y, End2D.x, End2D.y)

                    m_dScaledRadius = m_dCircleRadius * m_oSelectedView.ScaleFactor
                Else
                    Center2d.copy(m_pCenter)
                    Start2D.copy(m_pStart)
                    End2D.copy(m_pEnd)
                    m_dScaledRadius = m_dCircleRadius
                End If

                If m_oHighlight1 Is Nothing Then
                    oArcHL = oSheet.Arcs2d
                    m_oHighlight1 = oArcHL.AddByCenterStartEnd(Center2d.x, Center2d.y, _
                                                             Start2D.x, Start2D.y, _
                                                             End2D.x, End2D.y)
                    oStyleHl = m_oHighlight1.Style
                    oStyleHl.LinearColor = m_SelectedElementColor
                    oStyleHl.Width = 0.0005
                End If

        End Select

        ' Restyles the highlight copy; if that copy was not created, the Nothing branch removes
        ' the arrows and the section highlight instead.
        UpdateHighlight(oSheet.Application, m_oHighlight1)

        Start2D = Nothing
        End2D = Nothing
        Center2d = Nothing
        pSwap = Nothing
        pDestPoint = Nothing

        ReleaseCOM(oStyleHl)
        ReleaseCOM(oLineHL)
        ReleaseCOM(oArcHL)
        ReleaseCOM(oCircHL)
        ReleaseCOM(oSheet)

    End Function

    ''' <summary>
    ''' True only when the arc's parent has a fixed type code, casts to a Group, and has a name
    ''' starting with the bead prefix that DrawBead writes; an arc of Nothing returns False.
    ''' </summary>
    Private Function IsArcInBeadGroup(ByVal Arc As Arc2d) As Boolean
        'ermittelt, ob das mitgegebene Arc zu einer Schweiß-Group gehört
        If Arc Is Nothing Then Exit Function
        Dim bResult As Boolean = False
        If ToolBase.GetObjectType(Arc.Parent) = -637360432 Then
            Dim oGroup As Group
            oGroup = TryCast(Arc.Parent, Group)
            If Not oGroup Is Nothing Then
                If oGroup.UserDefinedName.StartsWith(BEAD_GROUP) Then
                    bResult = True
                    'ja, das ist eine bead Group
                End If
            End If
        End If
        Return bResult
    End Function


    ''' <summary>
    ''' Converts a length into a bead count at one bead per bead size: lines and arcs round to the
    ''' nearest whole number, while circles round down. Returns 1 for a zero bead size, and returns
    ''' 0 after a message when the count is 0 or above 998.
    ''' </summary>
    Private Function GetBeadArcCount(ByRef nObjectType As Short, ByRef LengthIn As Double, ByRef BeadSizeMeter As Double, ByVal FunctionName As String) As Short
        Dim dArc1Sweep As Short = 0

        If BeadSizeMeter = 0 Then
            dArc1Sweep = 1
        Else
            Select Case nObjectType
                Case DrawMode.MODE_LINE, DrawMode.MODE_ARC
                    ' Example: 0.01 / 0.0028284 ≈ 3.54 gives 4 beads for a line (Int of 4.04) but
                    ' 3 for a circle (Int of 3.54).
                    dArc1Sweep = Int(LengthIn / BeadSizeMeter + 0.5)
                Case DrawMode.MODE_CIRCLE
                    dArc1Sweep = Int(LengthIn / BeadSizeMeter)
            End Select
            Dim OldUILanguage As Integer
            If dArc1Sweep = 0 Then
                MsgBox(gCmdNLS.GetNLString("Cmd1.MsgBeadLengthTooSmall", OldUILanguage), _
                   MsgBoxStyle.Information, FunctionName)
            Else
                ' Counts above 998 are refused and returned as 0, which callers treat as nothing
                ' to draw.
                If dArc1Sweep > 998 Then
                    dArc1Sweep = 0
                    MsgBox(gCmdNLS.GetNLString("Cmd1.MsgBeadLengthTooLarge", OldUILanguage), _
                           MsgBoxStyle.Information, FunctionName)
                End If
            End If
        End If
        GetBeadArcCount = dArc1Sweep
    End Function

    ''' <summary>
    ''' Makes the visible or hidden bead style active, creating it on first use by cloning the
    ''' standard style that InitSEEnvironment found. The visible clone gets half the source width,
    ''' and no width change is made for the hidden clone. If creation fails, the active style is
    ''' left unchanged.
    ''' </summary>
    Public Sub InitLineStyle(ByRef oDoc As DraftDocument, ByVal DrawHidden As Boolean)
        Dim oLinStyls As LinearStyles = Nothing
        Dim oLinStyl As LinearStyle = Nothing
        Dim OldLinStyleName As String = ""
        Dim dOldLengthOffset As Object

        ' Item throws when the style does not exist, and that exception is what sends control to
        ' the creation path.
        Try
            oLinStyls = oDoc.LinearStyles
            If DrawHidden Then
                OldLinStyleName = BEAD_HIDDEN_LINE_STYLE
                oLinStyl = oLinStyls.Item(BEAD_HIDDEN_LINE_STYLE)
            Else
                OldLinStyleName = BEAD_LINE_STYLE
                oLinStyl = oLinStyls.Item(BEAD_LINE_STYLE)
            End If
            'LinStyl vorhanden
        Catch ex As Exception
            Dim strLinStyle As String
            Try
                If DrawHidden Then
                    strLinStyle = m_LineStyleVerdeckt
                    oLinStyls.Add(BEAD_HIDDEN_LINE_STYLE, m_LineStyleVerdeckt)
                Else
                    'neue Klonmethode
                    oLinStyls.Add(BEAD_LINE_STYLE, m_LineStyleSichtbar)
                    oLinStyl = oLinStyls.Item(m_LineStyleSichtbar)
                    dOldLengthOffset = oLinStyl.Width
                    ReleaseCOM(oLinStyl)
                    oLinStyl = oLinStyls.Item(BEAD_LINE_STYLE)
                    ' Half the source width, for example 0.5 becomes 0.25, so bead arcs draw
                    ' thinner than the source style.
                    oLinStyl.Width = dOldLengthOffset / 2
                End If
            Catch ex2 As Exception
                OldLinStyleName = ""
            End Try

        Finally
            ' Runs on every path; an empty name marks a failed creation, so nothing is activated
            ' in that case.
            If Not OldLinStyleName = "" Then oLinStyls.Active = OldLinStyleName
        End Try
        ReleaseCOM(oLinStyl)
        ReleaseCOM(oLinStyls)

    End Sub

    ''' <summary>
    ''' Builds the bead group from the cached selection and side: a row of arcs along a line, around
    ''' part of a circle or arc, or all the way round a circle, all in one group named with the bead
    ''' prefix plus the formatted size. Returns that name, or an empty string when no bead was
    ''' drawn. The cached points are cleared at the end, so a new selection is needed before the
    ''' next call.
    ''' </summary>
    Public Function DrawBead(ByRef oDraftDoc As DraftDocument, ByVal FunctionName As String) As String
        Dim BeadGroupName As String = ""
        Dim VLine2D As Geometry.Line2D
        'Nach Schweissnaht mit 2 Kreisen
        Dim ArcLine2D As New Geometry.Line2D
        Dim BeadArc As Short
        Dim dx As Double
        Dim dy As Double
        Dim ratio As Double
        Dim dArcCenterDist As Double
        Dim dArcCenterRadius As Double
        Dim pDestPoint As Geometry.Point2D
        Dim dDeltaAngle As Double
        Dim dStartAngle As Double
        Dim pStart As Geometry.Point2D
        Dim pEnd As Geometry.Point2D
        Dim pSwap As Geometry.Point2D
        Dim pArcEnd As New Geometry.Point2D
        Dim pArcCenter As New Geometry.Point2D
        Dim dHalfBeadsize As Double
        Dim dsweepAngle As Double
        Dim dArc2sweep As Double
        Dim oSheet As Sheet = Nothing
        Dim oArcs As Arcs2d = Nothing
        Dim oArc(1) As Arc2d
        Dim oGroups As Groups = Nothing
        Dim oGroup(1) As Group

        ' Beads go onto the view's sheet for view-bound elements and onto the active sheet
        ' otherwise.
        If m_bObjectInView Then

            oSheet = m_oSelectedView.Sheet
        Else
            oSheet = oDraftDoc.ActiveSheet
        End If

        'Preparations
        'neues Linear-Style für Bead
        oDraftDoc.Application.ScreenUpdating = False
        ' Activates the bead style before any arc is added so the arcs take it; DoHidden selects
        ' the hidden variant.
        InitLineStyle(oDraftDoc, DoHidden)
        'isometric 2 circle => beadsize at 45 Degree => segments after 90 degree
        dHalfBeadsize = gdBeadSize * 1.2 / 2.0
        ' Each bead arc has radius 0.6 × size (dHalfBeadsize) and a chord of one bead size; its
        ' center lies dArcCenterDist = √(0.36 − 0.25) × size ≈ 0.3317 × size from the chord
        ' midpoint, because √(0.3317² + 0.5²) = 0.6.
        dArcCenterDist = Sqrt((dHalfBeadsize * dHalfBeadsize) - (gdBeadSize * gdBeadSize * 0.25))

        oArcs = oSheet.Arcs2d
        oGroups = oSheet.Groups

        If gSelectedObjectType = DrawMode.MODE_LINE Then

            pStart = New Geometry.Point2D(m_pStart)
            pEnd = New Geometry.Point2D(m_pEnd)
            ' For a section, length and count are recomputed from the section ends; the type
            ' passes through a local Short because GetBeadArcCount takes it ByRef.
            If DoPartial Then
                m_LineLenght = pStart.DistanceBetweenPoints(pEnd)
                Dim nObjectType As Short
                nObjectType = gSelectedObjectType
                m_BeadCount = GetBeadArcCount(nObjectType, m_LineLenght, gdBeadSize, FunctionName)
                gSelectedObjectType = nObjectType
            End If

            If m_BeadCount > 0 Then


                ' Side 2 reverses the line, which flips its perpendicular, so the same + offset
                ' below lands on the other side and the row starts from the other end.
                If m_nBeadSide = 2 Then
                    pSwap = pStart
                    pStart = pEnd
                    pEnd = pSwap
                End If

                m_lLine.ThroughTwoPoints(pStart, pEnd)
                ' dx, dy is one bead-size step along the line; a line running along x with size
                ' 0.0028284 gives (0.0028284, 0).
                dx = (pEnd.x - pStart.x) * gdBeadSize / m_LineLenght
                dy = (pEnd.y - pStart.y) * gdBeadSize / m_LineLenght
                ' Fraction of the length placed before the first bead, which centers the row: L
                ' 0.1, size 0.0028284 and 35 beads give (0.1 − 34 × 0.0028284) / 0.2 ≈ 0.0192,
                ' about 0.0019 of margin at each end.
                ratio = (m_LineLenght - (gdBeadSize * (m_BeadCount - 1))) / (2.0 * m_LineLenght)

                pDestPoint = pStart.LinearInterpolatedVector(pEnd, ratio)

                VLine2D = New Geometry.Line2D()
                VLine2D.SetExplicit(pDestPoint, m_lLine.pV.Perpendicular().Normalize())

                ' Side 3 spans the chord half a bead on each side of the line, and the arc center
                ' is moved along the line by dArcCenterDist.
                If m_nBeadSide = 3 Then
                    pDestPoint.x = VLine2D.pU.x - (VLine2D.pV.x * gdBeadSize / 2.0)
                    pDestPoint.y = VLine2D.pU.y - (VLine2D.pV.y * gdBeadSize / 2.0)
                    pArcEnd.x = VLine2D.pU.x + (VLine2D.pV.x * gdBeadSize / 2.0)
                    pArcEnd.y = VLine2D.pU.y + (VLine2D.pV.y * gdBeadSize / 2.0)
                    ArcLine2D.SetExplicit(VLine2D.pU, VLine2D.pV.Perpendicular().Normalize())
                    pArcCenter.x = ArcLine2D.pU.x + (ArcLine2D.pV.x * dArcCenterDist)
                    pArcCenter.y = ArcLine2D.pU.y + (ArcLine2D.pV.y * dArcCenterDist)


                Else
                    ' Sides 1 and 2 run the chord from the line outward by one bead size, with the
                    ' center offset from the chord midpoint along the line.
                    pArcEnd.x = VLine2D.pU.x + (VLine2D.pV.x * gdBeadSize)
                    pArcEnd.y = VLine2D.pU.y + (VLine2D.pV.y * gdBeadSize)
                    ArcLine2D.SetExplicit(VLine2D.pU + (VLine2D.pV * (gdBeadSize / 2.0)), VLine2D.pV.Perpendicular().Normalize())
                    pArcCenter.x = ArcLine2D.pU.x + (ArcLine2D.pV.x * dArcCenterDist)
                    pArcCenter.y = ArcLine2D.pU.y + (ArcLine2D.pV.y * dArcCenterDist)

                End If

                ' One group per call collects all bead arcs; AddToGroup receives the count 1 and
                ' the array holding the new arc.
                oGroup(0) = oGroups.Add()

                For BeadArc = 0 To m_BeadCount - 1
                    oArc(0) = oArcs.AddByCenterStartEnd(pArcCenter.x + (BeadArc * dx), _
                                                        pArcCenter.y + (BeadArc * dy), _
                              pDestPoint.x + (BeadArc * dx), _
                                                    pDestPoint.y + (BeadArc * dy), _
                                                    pArcEnd.x + (BeadArc * dx), _
                                                    pArcEnd.y + (BeadArc * dy))
                    oGroup(0).AddToGroup(1, oArc)

                    ReleaseCOM(oArc(0))

                Next
                ' The name ties the group to the prefix test in IsArcInBeadGroup and shows the
                ' bead size in document units.
                BeadGroupName = "Schweißung " & goUom.FormatUnit(UnitDistance, Weld2D.ConfUser.Config.BeadSize / 1000.0)
                oGroup(0).UserDefinedName = BeadGroupName

            End If
        ElseIf (gSelectedObjectType = DrawMode.MODE_ARC) Or ((gSelectedObjectType = DrawMode.MODE_CIRCLE) And DoPartial) Then

            Dim dArcStart As Double
            Dim dArcEnd As Double
            ' A partial circle keeps the clicked angles: a negative sweep is used with its sign
            ' dropped, and a positive one is taken the other way round. Example: 1.0 to 2.0 gives
            ' delta 2.0 − 2π ≈ −4.283 and sweep 1.0 + 4.283 = 5.283.
            If gSelectedObjectType = DrawMode.MODE_CIRCLE Then
                dArcStart = m_dSectionStartAngle
                dArcEnd = m_dSectionEndAngle
                dsweepAngle = (dArcEnd - dArcStart)
                If Abs(dsweepAngle) < 0.000001 Then
                    'ist eh kein Mausabstand gewesen
                Else
                    If dsweepAngle < 0 Then
                        dStartAngle = dArcStart
                        dDeltaAngle = dArcEnd
                        dsweepAngle = -dsweepAngle
                    Else
                        dStartAngle = dArcStart
                        dDeltaAngle = dArcEnd - (2 * PI)
                        dsweepAngle = dStartAngle - dDeltaAngle
                    End If
                End If
            Else
                'ARC
                If DoPartial Then
                    'Project click sections to arc area
                    dArcStart = ForceInsideArcInterval(m_dSectionStartAngle, m_dArcStartAngle, m_dArcEndAngle)
                    dArcEnd = ForceInsideArcInterval(m_dSectionEndAngle, m_dArcStartAngle, m_dArcEndAngle)
                    'Project to nearest end
                    If m_dArcStartAngle < m_dArcEndAngle Then
                        If dArcStart > dArcEnd Then
                            dSwap(dArcStart, dArcEnd)
                        End If
                    Else
                        If dArcStart < dArcEnd Then
                            dSwap(dArcStart, dArcEnd)
                        End If
                    End If
                Else
                    'Take arc entire interval
                    dArcStart = m_dArcStartAngle
                    dArcEnd = m_dArcEndAngle
                End If
                dsweepAngle = (dArcEnd - dArcStart)
                If Abs(dsweepAngle) < 0.000001 Then
                    'ist eh kein Mausabstand gewesen
                Else
                    ' Beads are laid from dArcEnd; for a negative sweep the other end is moved
                    ' down by 2π and the sweep is recomputed as end minus that angle.
                    If dsweepAngle > 0 Then
                        dStartAngle = dArcEnd
                        dDeltaAngle = dArcStart
                    Else
                        dStartAngle = dArcEnd
                        dDeltaAngle = dArcStart - (2 * PI)
                        dsweepAngle = dArcEnd - dDeltaAngle
                    End If
                End If
            End If

            ' Partial sections always count with arc rounding (to the nearest), even on circles.
            m_LineLenght = m_dCircleRadius * dsweepAngle
            If DoPartial Then
                m_BeadCount = GetBeadArcCount(DrawMode.MODE_ARC, m_LineLenght, gdBeadSize, FunctionName)
            Else
                Dim nObjectType As Short
                nObjectType = gSelectedObjectType
                m_BeadCount = GetBeadArcCount(nObjectType, m_LineLenght, gdBeadSize, FunctionName)
                gSelectedObjectType = nObjectType
            End If

            If m_BeadCount > 0 Then
                'nur alle 90° kräftig
                dArc2sweep = dsweepAngle * gdBeadSize / m_LineLenght
                ' dArc2sweep is the angle of one bead along the radius, size / r, and ratio is
                ' half of the leftover angle. Example: r 0.05, sweep π/2 and 28 beads give a step
                ' ≈ 0.0566 and leftover ≈ 1.5708 − 27 × 0.0566 ≈ 0.0435, so ratio ≈ 0.0217.
                ratio = (dsweepAngle - (dArc2sweep * (m_BeadCount - 1))) / 2.0

                ' Side 1 puts beads inside (chord from r to r − size, starting at dDeltaAngle,
                ' center offset mirrored). Side 2 puts them outside (r to r + size), with step and
                ' ratio negated to run the other way. Side 3 straddles r by lowering
                ' m_dCircleRadius by half a size.
                Select Case m_nBeadSide
                    Case 1
                        dStartAngle = dDeltaAngle
                        dArcCenterRadius = m_dCircleRadius - (gdBeadSize / 2.0)
                        dy = m_dCircleRadius - gdBeadSize
                        dArcCenterDist = -dArcCenterDist
                    Case 2
                        dArcCenterRadius = m_dCircleRadius + (gdBeadSize / 2.0)
                        dy = m_dCircleRadius + gdBeadSize
                        dArc2sweep = -dArc2sweep
                        ratio = -ratio
                    Case 3
                        dArcCenterRadius = m_dCircleRadius
                        dy = m_dCircleRadius + (gdBeadSize / 2.0)
                        m_dCircleRadius = m_dCircleRadius - (gdBeadSize / 2.0)
                        dArc2sweep = -dArc2sweep
                        ratio = -ratio
                End Select

                'zuerst Option2: nach Kreisbogen
                pStart = New Geometry.Point2D

                ' Template bead at angle 0 relative to the center: start at the inner chord end,
                ' end at the outer one, and arc center at (dArcCenterRadius, dArcCenterDist). Each
                ' bead rotates this template and adds m_pCenter.
                pStart.x = m_dCircleRadius
                pStart.y = 0
                pArcEnd.x = dy
                pArcEnd.y = 0
                pArcCenter.x = dArcCenterRadius
                pArcCenter.y = dArcCenterDist

                ' The centering margin is added once, and the loop then steps by dArc2sweep.
                dStartAngle = dStartAngle + ratio

                Dim pOuterArcStart As New Geometry.Point2D
                Dim pOuterArcEnd As New Geometry.Point2D
                Dim pInnerArcCenter As New Geometry.Point2D

                oGroup(0) = oGroups.Add()

                For BeadArc = 0 To m_BeadCount - 1
                    'mit variablem Winkel zur Nullinie, tritt entgegen Uhrzeiger auf
                    ratio = dStartAngle + (BeadArc * dArc2sweep)
                    'Jetzt Vektoren drehen
                    pOuterArcStart.copy(pStart.RotatePoint(ratio))
                    pOuterArcEnd.copy(pArcEnd.RotatePoint(ratio))
                    pInnerArcCenter.copy(pArcCenter.RotatePoint(ratio))


                    ' Points are offset by m_pCenter in element coordinates; in this branch ratio
                    ' is reused as the rotation angle and dy as the outer radius.
                    oArc(0) = oArcs.AddByCenterStartEnd(m_pCenter.x + pInnerArcCenter.x, _
                                        m_pCenter.y + pInnerArcCenter.y, _
                                        m_pCenter.x + pOuterArcStart.x, _
                                        m_pCenter.y + pOuterArcStart.y, _
                                        m_pCenter.x + pOuterArcEnd.x, _
                                        m_pCenter.y + pOuterArcEnd.y)


                    oGroup(0).AddToGroup(1, oArc)

                    ReleaseCOM(oArc(0))

                Next


                BeadGroupName = "Schweißung " & goUom.FormatUnit(UnitDistance, Weld2D.ConfUser.Config.BeadSize / 1000.0)
                oGroup(0).UserDefinedName = BeadGroupName

            End If
        ElseIf (gSelectedObjectType = DrawMode.MODE_CIRCLE) Then

            ' Whole circle: beads are spread evenly from angle 0, so 111 beads give a step of
            ' 2π/111 ≈ 0.0566 rad. Here dStartAngle and dDeltaAngle hold the center radius and the
            ' outer radius, not angles.
            dArc2sweep = 2 * PI / m_BeadCount
            Select Case m_nBeadSide
                Case 1
                    dStartAngle = m_dCircleRadius - (gdBeadSize / 2.0)
                    dDeltaAngle = m_dCircleRadius - gdBeadSize
                    dArcCenterDist = -dArcCenterDist

                Case 2
                    dStartAngle = m_dCircleRadius + (gdBeadSize / 2.0)
                    dDeltaAngle = m_dCircleRadius + gdBeadSize

                Case 3
                    dStartAngle = m_dCircleRadius
                    dDeltaAngle = m_dCircleRadius + (gdBeadSize / 2.0)
                    m_dCircleRadius = m_dCircleRadius - (gdBeadSize / 2.0)
            End Select

            'zuerst Option2: nach Kreisbogen
            pStart = New Geometry.Point2D

            pStart.x = m_dCircleRadius
            pStart.y = 0
            pArcEnd.x = dDeltaAngle
            pArcEnd.y = 0
            pArcCenter.x = dStartAngle
            pArcCenter.y = dArcCenterDist

            Dim pOuterArcStart As New Geometry.Point2D
            Dim pOuterArcEnd As New Geometry.Point2D
            Dim pInnerArcCenter As New Geometry.Point2D

            oGroup(0) = oGroups.Add

            For BeadArc = 0 To m_BeadCount - 1
                'mit variablem Winkel zur Nullinie, tritt entgegen Uhrzeiger auf
                dsweepAngle = BeadArc * dArc2sweep
                'Jetzt Vektoren drehen
                pOuterArcStart.copy(pStart.RotatePoint(dsweepAngle))
                pOuterArcEnd.copy(pArcEnd.RotatePoint(dsweepAngle))
                pInnerArcCenter.copy(pArcCenter.RotatePoint(dsweepAngle))

                oArc(0) = oArcs.AddByCenterStartEnd(m_pCenter.x + pInnerArcCenter.x, _
                                m_pCenter.y + pInnerArcCenter.y, _
                                m_pCenter.x + pOuterArcStart.x, _
                                m_pCenter.y + pOuterArcStart.y, _
                                m_pCenter.x + pOuterArcEnd.x, _
                                m_pCenter.y + pOuterArcEnd.y)

                ' Here the arc element itself is passed instead of the array.
                oGroup(0).AddToGroup(1, oArc(0))


            Next

            BeadGroupName = "Schweißung " & goUom.FormatUnit(UnitDistance, Weld2D.ConfUser.Config.BeadSize / 1000.0)
            oGroup(0).UserDefinedName = BeadGroupName

        End If

        ' Leaves the visible bead style active after drawing; RestoreSEEnvironment later puts the
        ' original style back.
        InitLineStyle(oDraftDoc, False)

        ReleaseCOM(oArcs)
        ReleaseCOM(oArc(0))
        ReleaseCOM(oGroups)
        ReleaseCOM(oGroup(0))

        ' Cached geometry is cleared, so the preview routines need a fresh GetSelectedObject.
        m_pStart = Nothing
        m_pEnd = Nothing
        m_lLine = Nothing
        m_pCenter = Nothing

        m_pSectionEndClick = Nothing
        m_pSectionStartClick = Nothing

        m_pArrowStart1 = Nothing
        m_pArrowEndLeft1 = Nothing
        m_pArrowEndRight1 = Nothing
        m_pArrowStart2 = Nothing
        m_pArrowEndLeft2 = Nothing
        m_pArrowEndRight2 = Nothing

        ' Screen updates resume only here, after every arc exists.
        oDraftDoc.Application.ScreenUpdating = True

        DrawBead = BeadGroupName
    End Function

    ' Force an interval value to be within an explicit given radian interval.
    ' It is not required that this interval be known as increasing, cycling after 2*PI is allowed.
    Private Function ForceInsideArcInterval(ByVal val As Double, ByVal low As Double, ByVal high As Double) As Double
        ' When low is negative, the interval is shifted to start at 0, and the value is shifted by
        ' the same amount and wrapped once by 2π. A value inside is returned (wrapped if needed),
        ' one below returns low, and one above returns high. Example: low −0.783, high 0.717 and
        ' val 6.0 shift to 6.783, wrap to 0.5 and return −0.283; val 3.0 shifts to 3.783, which is
        ' above 1.5, and returns 0.717.
        Dim newlow As Double
        Dim newhigh As Double
        Dim newval As Double

        If (high - low) > 2 * PI Then
            'full circle, always OK
            ForceInsideArcInterval = val
        End If

        If low < 0 Then
            newhigh = (high - low)
            newval = val - low
            If newval > 2 * PI Then
                newval = newval - 2 * PI
                val = val - 2 * PI
            End If
            newlow = 0
        Else
            ' A non-negative interval is tested as given, without any wrapping.
            newlow = low
            newhigh = high
            newval = val
        End If

        If (newval >= newlow) And (newval <= newhigh) Then
            ForceInsideArcInterval = val
        Else
            If newval < newlow Then
                ForceInsideArcInterval = low
            Else
                If newval > newhigh Then
                    ForceInsideArcInterval = high
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Exchanges two ByRef values; DrawBead uses it to order clamped section angles along the arc
    ''' direction.
    ''' </summary>
    Private Sub dSwap(ByRef a As Double, ByRef b As Double)
        Dim c As Double
        c = a
        a = b
        b = c
    End Sub
End Module
