' Applies one-click edits to a drawing dimension object. SetDim switches on a DimFunctions code to
' change the dimension's terminators, text break position, prefix and suffix strings, display type
' or tolerance form, and reports whether the edit applied. GenerateCountStrings must run before
' the multiply and PostXn edits, because it fills the shared count and format fields that those
' cases read. Arrow, point and value-side edits read two terminator positions from the dimension's
' display data, classify the line between them into one of eight directions with
' CalcVectorDirection or Calc3dVectorDirection, and pick left or right from that class. Tolerance
' edits go through private helpers that rewrite the upper and lower tolerance strings when
' switching between plain and signed tolerance display.
Imports System.Math
Imports System.Runtime.InteropServices
Module DimEdFunctions
    Const LOGPIXELSX = 88 'logical pixels/inch in X
    Const LOGPIXELSY = 90 'logical pixels/inch in Y

    ''' <summary>
    ''' Chooses the format set that GenerateCountStrings builds: True adds the per-item value and a
    ''' "( = ... )" wrapper around the dimension's own value, False leaves only "count x". It is
    ''' read only when GenerateCountStrings runs, so changing it has no effect until that method is
    ''' called again.
    ''' </summary>
    Public DoSum As Boolean = True
    ' Count for DimXn for both FullCircle and not Fullcircle
    Public RepeatCount As Integer
    ''' <summary>
    ''' Divisor and count shown by the MultiplyX2, MultiplyX4 and MultiplyXn cases of SetDim. Only a
    ''' GenerateCountStrings call with IsFullCircle False updates it.
    ''' </summary>
    Public CurrentRepeatCount As Integer
    ''' <summary>
    ''' Count used by MultiplyXnFullCircle, which shows 360 divided by this value as the per-item
    ''' angle. Only a GenerateCountStrings call with IsFullCircle True updates it.
    ''' </summary>
    Public RepeatCount360 As Integer

    ' Strings for DimXn
    Public Prefix As String
    ''' <summary>
    ''' Composite format strings fed to String.Format with the count as {0} and the per-item size as
    ''' {1}. A format without {1} simply ignores the second argument.
    ''' </summary>
    Public PrefixFormat As String
    Public PrefixFormatAng As String
    ''' <summary>
    ''' Text written as the dimension suffix by the multiply and PostXn cases. When DoSum is set it
    ''' closes the "( =" opened by PrefixFormat, so the dimension reads like "4 x 25 ( = 100 )".
    ''' </summary>
    Public Suffix As String
    Public SuffixFormat As String

    ''' <summary>
    ''' Codes are grouped in blocks of 100, and members after each explicit value count up by one,
    ''' so PostXn is 1002 and MultiplyXnFullCircle is 1203. GetSpecialToolTip formats this number as
    ''' four digits to build a resource key, so renumbering a member changes which tool-tip text it
    ''' gets.
    ''' </summary>
    Public Enum DimFunctions
        ' Put in steps of 100, to allow for exchange of criteria
        NoFunction = -1
        LineArrowLeft = 0
        LineArrowRight
        LineArrowBoth
        LineArrowNone

        LineArrowsInside = 100
        LineArrowsOutside

        PointRight = 200
        PointLeft
        PointBoth

        DiameterBent = 300
        DiameterNotBent

        RadiusLineNotConnect = 400
        RadiusLineConnect
        RadiusLineConnInside

        ValueCenter = 500
        ValueRight
        ValueLeft
        ValueBackground

        PrefixDiameter = 600
        PrefixDiamOff
        PrefixSquare
        PrefixWidthFlats

        PrefixTilde = 700
        PrefixSystem
        PrefixSphereDiameter
        PrefixSphereRadius

        PrefixArcLength = 800
        PrefixDevelopedLength
        ReferenceDim
        BaseSizeDim

        InspectionDim = 900
        Equal
        ReferenceEqual
        HoleCallout

        PostX2 = 1000
        PostX4
        PostXn
        BaseDim

        MinDim = 1100
        MaxDim
        D1102
        X45Deg

        MultiplyX2 = 1200
        MultiplyX4
        MultiplyXn
        MultiplyXnFullCircle

        ResetPrefix = 1300
        ResetDim
        ResetPostfix
        ResetAll

        DimValueNominal = 1400
        DimValueTolerance
        DimValueTolClass
        DimValueHoleShaft


    End Enum

    Public Enum NavGroups
        NGFavorites
        NGLinesAndSymbols
        NGArrows
        NGPosition
        NGPrefix
        NGSpecial
        NGReset
        NGDimType
    End Enum


#Region "API"
    ''' <summary>
    ''' GDI and user32 entry points used only by GetDisplayResolution. Passing 0 as the window
    ''' handle to GetDC returns the device context of the whole screen.
    ''' </summary>
    Private Declare Function GetDC Lib "user32" (ByVal hwnd As Integer) As Integer
    Private Declare Function ReleaseDC Lib "user32" (ByVal hwnd As Integer, ByVal hdc As Integer) As Integer
    Private Declare Function GetDeviceCaps Lib "gdi32" (ByVal hdc As Integer, ByVal nIndex As Integer) As Integer
#End Region

    ''' <summary>
    ''' Fills all shared count and format fields in one call. Each call overwrites Prefix,
    ''' PrefixFormat, PrefixFormatAng and Suffix, so a full-circle call after a normal one also
    ''' changes the strings later used by MultiplyXn and PostXn. Only the count field matching
    ''' IsFullCircle is updated.
    ''' </summary>
    Public Sub GenerateCountStrings(Count As Integer, IsFullCircle As Boolean)
        If IsFullCircle Then
            RepeatCount360 = Count
        Else
            CurrentRepeatCount = Count
        End If
        ' Plain prefix used for radial and diameter dimensions, where no per-item value is shown;
        ' a count of 4 gives "4 x" whatever DoSum is.
        Prefix = Count.ToString & " x"
        PrefixFormat = "{0} x"
        ' Reset first so a field that no branch below assigns cannot keep text from an earlier
        ' call.
        PrefixFormatAng = ""
        Suffix = ""
        If DoSum Then
            ' Full circle with DoSum and count 6: MultiplyXnFullCircle formats "{0} x {1:0.#}°"
            ' with 6 and 360/6 to give "6 x 60°", and the suffix spells out the total.
            ' PrefixFormat keeps its plain "{0} x" in this branch.
            If IsFullCircle Then
                PrefixFormatAng = "{0} x {1:0.#}°"
                Suffix = "( = 360° )"
            Else
                ' Not full circle with DoSum and count 4 on a linear value of 100 after scaling:
                ' the prefix becomes "4 x 25 ( =" and Suffix ")" closes it after the shown value.
                ' "0.#" keeps at most one decimal, so 100/3 shows as 33.3.
                PrefixFormat = "{0} x {1:0.#} ( ="
                PrefixFormatAng = "{0} x {1:0.#}° ( ="
                Suffix = ")"
            End If
        Else
            ' Without DoSum both formats give just "count x" and no suffix, so the per-item value
            ' passed to String.Format is dropped.
            PrefixFormat = "{0} x"
            PrefixFormatAng = "{0} x"
            Suffix = ""
        End If
    End Sub

    ''' <summary>
    ''' Reads the horizontal logical pixels per inch of the screen, for example 96 at default
    ''' scaling. The device context from GetDC is released before returning so no screen DC stays
    ''' held.
    ''' </summary>
    Public Function GetDisplayResolution() As Integer
        Dim ppi As Integer
        Dim screenDC As Integer

        screenDC = GetDC(0)
        ppi = GetDeviceCaps(screenDC, LOGPIXELSX)
        ReleaseDC(0, screenDC)
        Return ppi
    End Function

    ''' <summary>
    ''' Applies the edit named by FunctionNumber to SelectedDim and returns True if the case ran its
    ''' edit, False if the code was NoFunction, unknown, or not valid for this dimension type. Some
    ''' cases return True even when no branch matched the type and nothing changed, as in
    ''' PrefixDiameter for an angular dimension. SubFunction is only read by the three DimValue
    ''' tolerance cases, where it picks the target display form.
    ''' </summary>
    Public Function SetDim(ByVal FunctionNumber As DimFunctions, ByVal SubFunction As Integer, ByRef SelectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension) As Boolean

        ' Only the tolerance, class and fit cases use RetVal, to gate whether their edit runs; the
        ' function result is DoOperation.
        Dim RetVal As Boolean = True

        ' True for any active document that is not a draft sheet. Those documents may have
        ' terminator points off the Z = 0 plane, so direction is then computed with
        ' Calc3dVectorDirection.
        Dim Pres3d As Boolean = (VALRETIATool.SEApplication.ActiveDocumentType <> SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igDraftDocument) 'True if window is 3D

        '+++ Filter type of dimension
        Dim DoOperation As Boolean = True
        Dim seDimType As SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants
        Dim seDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension = SelectedDim
        ' The type read here drives which branch each case takes; it is read once, before any edit
        ' changes the dimension.
        seDimType = seDim.DimensionType

        ' Check the function number and call corresponding code
        Select Case FunctionNumber

            Case DimFunctions.NoFunction
                DoOperation = False

            ' Shows only one side of a linear or circular diameter dimension so a single arrow
            ' remains. The terminator and projection display is set to "left" only when the second
            ' terminator lies leftward or straight below the first; otherwise it is set to
            ' "right", so the arrow stays on the same screen side whichever end the dimension was
            ' drawn from.
            Case DimFunctions.LineArrowLeft
                If seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igLinearDimension _
                 Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igCircularDiameterDimension Then

                    Dim displayData As SolidEdgeFrameworkSupport_VALRETIA.DisplayData
                    Dim terminatorType As SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants
                    Dim terminatorFlag As Boolean

                    Dim x1 As Double
                    Dim y1 As Double
                    Dim z1 As Double
                    Dim x2 As Double
                    Dim y2 As Double
                    Dim z2 As Double

                    Dim termValue1 As Double
                    Dim termValue2 As Double
                    Dim termValue3 As Double
                    Dim termValue4 As Double
                    Dim termValue5 As Double
                    Dim termValue6 As Double
                    Dim termValue7 As Double


                    ' Resets to both arrows with no one-sided display first, so the display data
                    ' read next reflects a complete dimension and not a side left off by an
                    ' earlier edit.
                    With seDim
                        .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igTermDisp_None
                        .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igProjDisp_NoProjection
                        .Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermArrow
                        .Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermArrow

                        displayData = .GetDisplayData()
                        ' With fewer than two terminators there is no direction to compute; Exit
                        ' Select leaves the reset state applied and the function still returns
                        ' True.
                        If displayData.GetTerminatorCount < 2 Then
                            Exit Select
                        End If
                        ' Pulls each terminator's type, flag and X, Y, Z position; only the
                        ' positions are used afterwards, and the trailing values are discarded.
                        displayData.GetTerminatorAtIndex(0, terminatorType, terminatorFlag, x1, y1, z1, termValue1, termValue2, termValue3, termValue4, termValue5, termValue6, termValue7)
                        displayData.GetTerminatorAtIndex(1, terminatorType, terminatorFlag, x2, y2, z2, termValue1, termValue2, termValue6, termValue4, termValue5, termValue6, termValue7)

                        Dim VectorDir As Short
                        If Pres3d Then
                            VectorDir = Calc3dVectorDirection(x1, y1, z1, x2, y2, z2)
                        Else
                            VectorDir = CalcVectorDirection(x1, y1, x2, y2)
                        End If

                        ' Directions 3 to 6 mean the second point is left of the first or straight
                        ' below it, 0 to 2 and 7 mean right or straight above. A result of -1
                        ' (coincident points) matches neither branch, leaving the reset state.
                        Select Case VectorDir
                            Case 3 To 6 ' Arrow left
                                .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igTermDisp_Left
                                .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igProjDisp_Left
                            Case 0 To 2, 7 ' Arrow right
                                .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igTermDisp_Right
                                .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igProjDisp_Right
                        End Select
                    End With

                Else
                    ' Other dimension types have no usable terminator direction here, so a fixed
                    ' side is set without reading display data.
                    seDim.Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igTermDisp_Right
                    seDim.Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igProjDisp_Right

                End If

            ' Mirror of LineArrowLeft: the same direction test picks the opposite side, and the
            ' fallback for other types is the left side.
            Case DimFunctions.LineArrowRight
                If seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igLinearDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igCircularDiameterDimension Then

                    Dim displayData As SolidEdgeFrameworkSupport_VALRETIA.DisplayData
                    Dim terminatorType As SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants
                    Dim terminatorFlag As Boolean

                    Dim x1 As Double
                    Dim y1 As Double
                    Dim z1 As Double
                    Dim x2 As Double
                    Dim y2 As Double
                    Dim z2 As Double


                    Dim termValue1 As Double
                    Dim termValue2 As Double
                    Dim termValue3 As Double
                    Dim termValue4 As Double
                    Dim termValue5 As Double
                    Dim termValue6 As Double
                    Dim termValue7 As Double


                    With seDim
                        .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igTermDisp_None
                        .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igProjDisp_NoProjection
                        .Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermArrow
                        .Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermArrow

                        displayData = .GetDisplayData()
                        If displayData.GetTerminatorCount < 2 Then
                            Exit Select
                        End If
                        displayData.GetTerminatorAtIndex(0, terminatorType, terminatorFlag, x1, y1, z1, termValue1, termValue2, termValue3, termValue4, termValue5, termValue6, termValue7)
                        displayData.GetTerminatorAtIndex(1, terminatorType, terminatorFlag, x2, y2, z2, termValue1, termValue2, termValue6, termValue4, termValue5, termValue6, termValue7)

                        Dim VectorDir As Short
                        If Pres3d Then
                            VectorDir = Calc3dVectorDirection(x1, y1, z1, x2, y2, z2)
                        Else
                            VectorDir = CalcVectorDirection(x1, y1, x2, y2)
                        End If

                        Select Case VectorDir
                            Case 3 To 6 ' Arrow left
                                .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igTermDisp_Right
                                .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igProjDisp_Right
                            Case 0 To 2, 7 ' Arrow right
                                .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igTermDisp_Left
                                .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igProjDisp_Left
                        End Select


                    End With

                Else
                    seDim.Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igTermDisp_Left
                    seDim.Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igProjDisp_Left
                End If

            ' Both arrows and no one-sided display; this is the same state that the one-sided
            ' cases reset to before measuring.
            Case DimFunctions.LineArrowBoth
                seDim.Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igTermDisp_None
                seDim.Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igProjDisp_NoProjection
                seDim.Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermArrow
                seDim.Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermArrow

            ' Like LineArrowBoth except projection lines are switched off entirely.
            Case DimFunctions.LineArrowNone
                seDim.Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igTermDisp_None
                seDim.Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igProjDisp_Off
                seDim.Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermArrow
                seDim.Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermArrow

            ' TerminatorPosition False and True select the two terminator placements on the
            ' dimension, here labelled inside and outside; the arrow style is reset in both cases.
            Case DimFunctions.LineArrowsInside
                seDim.Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igTermDisp_None
                seDim.Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igProjDisp_NoProjection
                seDim.Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermArrow
                seDim.Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermArrow
                seDim.TerminatorPosition = False

            Case DimFunctions.LineArrowsOutside
                seDim.Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igTermDisp_None
                seDim.Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igProjDisp_NoProjection
                seDim.Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermArrow
                seDim.Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermArrow
                seDim.TerminatorPosition = True


            ' Replaces one arrow with a point terminator on the right-hand end as seen on screen.
            ' Which property is changed depends on direction, because the origin terminator sits
            ' on the left when the line runs leftward and on the other end otherwise.
            Case DimFunctions.PointRight
                Dim locallocalTermPosition As Boolean
                If seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igLinearDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igCircularDiameterDimension Then

                    Dim displayData As SolidEdgeFrameworkSupport_VALRETIA.DisplayData
                    Dim terminatorType As SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants
                    Dim terminatorFlag As Boolean

                    Dim x1 As Double
                    Dim y1 As Double
                    Dim z1 As Double
                    Dim x2 As Double
                    Dim y2 As Double
                    Dim z2 As Double


                    Dim termValue1 As Double
                    Dim termValue2 As Double
                    Dim termValue3 As Double
                    Dim termValue4 As Double
                    Dim termValue5 As Double
                    Dim termValue6 As Double
                    Dim termValue7 As Double


                    ' Saved before the style writes and written back after them, so this edit ends
                    ' with the same inside/outside placement it started with.
                    locallocalTermPosition = seDim.TerminatorPosition

                    With seDim
                        .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igTermDisp_None
                        .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igProjDisp_NoProjection
                        .Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermArrow
                        .Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermArrow

                        displayData = .GetDisplayData()
                        If displayData.GetTerminatorCount < 2 Then
                            Exit Select
                        End If
                        displayData.GetTerminatorAtIndex(0, terminatorType, terminatorFlag, x1, y1, z1, termValue1, termValue2, termValue3, termValue4, termValue5, termValue6, termValue7)
                        displayData.GetTerminatorAtIndex(1, terminatorType, terminatorFlag, x2, y2, z2, termValue1, termValue2, termValue6, termValue4, termValue5, termValue6, termValue7)

                        Dim VectorDir As Short
                        If Pres3d Then
                            VectorDir = Calc3dVectorDirection(x1, y1, z1, x2, y2, z2)
                        Else
                            VectorDir = CalcVectorDirection(x1, y1, x2, y2)
                        End If

                        Select Case VectorDir
                            Case 3 To 6 ' Arrow left
                                ' Only the origin end turns into a point here; TerminatorType
                                ' stays an arrow from the reset above.
                                .Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermPoint
                            Case 0 To 2, 7 ' Arrow right
                                .Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermPoint
                                .Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermArrow

                        End Select

                        ' On the early Exit Select above this write-back is skipped, but this case
                        ' has not changed TerminatorPosition before that point.
                        .TerminatorPosition = locallocalTermPosition
                    End With

                Else
                    ' Other types get a fixed choice: point on the far end, arrow at the origin,
                    ' placement kept.
                    locallocalTermPosition = seDim.TerminatorPosition
                    seDim.Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermPoint
                    seDim.Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermArrow
                    seDim.TerminatorPosition = locallocalTermPosition
                End If

            ' Mirror of PointRight for the left-hand end, with the origin and far-end roles
            ' swapped in the direction test.
            Case DimFunctions.PointLeft
                Dim locallocalTermPosition As Boolean
                If seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igLinearDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igCircularDiameterDimension Then
                    Dim displayData As SolidEdgeFrameworkSupport_VALRETIA.DisplayData
                    Dim terminatorType As SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants
                    Dim terminatorFlag As Boolean

                    Dim x1 As Double
                    Dim y1 As Double
                    Dim z1 As Double
                    Dim x2 As Double
                    Dim y2 As Double
                    Dim z2 As Double


                    Dim termValue1 As Double
                    Dim termValue2 As Double
                    Dim termValue3 As Double
                    Dim termValue4 As Double
                    Dim termValue5 As Double
                    Dim termValue6 As Double
                    Dim termValue7 As Double


                    locallocalTermPosition = seDim.TerminatorPosition

                    With seDim
                        .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igTermDisp_None
                        .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igProjDisp_NoProjection
                        .Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermArrow
                        .Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermArrow

                        ' Forces one placement before reading the display data, so the terminator
                        ' positions are measured in a known state whatever placement the user had.
                        .TerminatorPosition = False
                        displayData = .GetDisplayData()
                        If displayData.GetTerminatorCount < 2 Then
                            ' The early exit must restore the saved placement here, because this
                            ' case changed it just above.
                            .TerminatorPosition = locallocalTermPosition
                            Exit Select
                        End If
                        displayData.GetTerminatorAtIndex(0, terminatorType, terminatorFlag, x1, y1, z1, termValue1, termValue2, termValue3, termValue4, termValue5, termValue6, termValue7)
                        displayData.GetTerminatorAtIndex(1, terminatorType, terminatorFlag, x2, y2, z2, termValue1, termValue2, termValue3, termValue4, termValue5, termValue6, termValue7)

                        Dim VectorDir As Short
                        If Pres3d Then
                            VectorDir = Calc3dVectorDirection(x1, y1, z1, x2, y2, z2)
                        Else
                            VectorDir = CalcVectorDirection(x1, y1, x2, y2)
                        End If


                        Select Case VectorDir
                            Case 3 To 6 ' Arrow left
                                .Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermPoint
                                .Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermArrow
                            Case 0 To 2, 7 ' Arrow right
                                .Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermPoint
                        End Select

                        .TerminatorPosition = locallocalTermPosition
                    End With

                Else
                    locallocalTermPosition = seDim.TerminatorPosition
                    seDim.Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermPoint
                    seDim.Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermArrow
                    seDim.TerminatorPosition = locallocalTermPosition
                End If

            ' Points on both ends need no direction, so it sets both terminators and only
            ' preserves the placement.
            Case DimFunctions.PointBoth
                Dim locallocalTermPosition As Boolean

                locallocalTermPosition = seDim.TerminatorPosition
                seDim.Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermPoint
                seDim.Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermPoint
                seDim.Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igTermDisp_None
                seDim.Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igProjDisp_NoProjection
                seDim.TerminatorPosition = locallocalTermPosition

            ' Horizontal text for radial and radial diameter types; any other type returns False
            ' and is left unchanged. DiameterNotBent below sets run-up text under the same type
            ' rule.
            Case DimFunctions.DiameterBent
                If seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igRadialDiameterDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igRadialDimension Then
                    seDim.Style.TextOrientation = SolidEdgeFrameworkSupport_VALRETIA.DimTextOrientationConstants.igDimTextOrientationHorizontal
                Else
                    ' This DimFunction cannot be performed
                    DoOperation = False
                End If

            Case DimFunctions.DiameterNotBent
                If seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igRadialDiameterDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igRadialDimension Then
                    seDim.Style.TextOrientation = SolidEdgeFrameworkSupport_VALRETIA.DimTextOrientationConstants.igDimTextOrientationRunup
                Else
                    ' This DimFunction cannot be performed
                    DoOperation = False
                End If


            ' Radius cases apply only to radial dimensions. The two LineConnect variants also
            ' force TerminatorPosition False, while RadiusLineConnInside sets it True and leaves
            ' LineConnect as it was.
            Case DimFunctions.RadiusLineNotConnect
                If seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igRadialDimension Then
                    seDim.Style.LineConnect = False
                    seDim.TerminatorPosition = False
                Else
                    ' This DimFunction cannot be performed
                    DoOperation = False
                End If

            Case DimFunctions.RadiusLineConnect
                If seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igRadialDimension Then
                    seDim.Style.LineConnect = True
                    seDim.TerminatorPosition = False
                Else
                    ' This DimFunction cannot be performed
                    DoOperation = False
                End If

            Case DimFunctions.RadiusLineConnInside
                If seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igRadialDimension Then
                    seDim.TerminatorPosition = True
                Else
                    ' This DimFunction cannot be performed
                    DoOperation = False
                End If

            ' Mid-text break with a distance of 0.5, unlike the side cases below, which set a
            ' distance from the text height.
            Case DimFunctions.ValueCenter
                seDim.BreakPosition = SolidEdgeFrameworkSupport_VALRETIA.DimBreakPositionConstants.igMidText
                seDim.BreakDistance = 0.5
            ' Moves the value text toward the left end on screen. Linear and circular diameter
            ' types derive the direction from the terminators; radial types are treated as
            ' direction 0. Any other type, or fewer than two terminators, leaves VectorDir at -1
            ' and no break is set, though the function still returns True.
            Case DimFunctions.ValueLeft
                Dim TextHeight As Double
                ' -1 is the "no direction" marker that the Select below ignores.
                Dim VectorDir As Short = -1

                If seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igLinearDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igCircularDiameterDimension Then
                    ' One-sided display is cleared before reading terminators so both ends are
                    ' present in the display data.
                    seDim.Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igTermDisp_None
                    seDim.Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igProjDisp_NoProjection
                    Dim displayData As SolidEdgeFrameworkSupport_VALRETIA.DisplayData
                    Dim terminatorType As SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants
                    Dim terminatorFlag As Boolean

                    Dim x1 As Double
                    Dim y1 As Double
                    Dim z1 As Double
                    Dim x2 As Double
                    Dim y2 As Double
                    Dim z2 As Double

                    Dim termValue1 As Double
                    Dim termValue2 As Double
                    Dim termValue3 As Double
                    Dim termValue4 As Double
                    Dim termValue5 As Double
                    Dim termValue6 As Double
                    Dim termValue7 As Double

                    displayData = seDim.GetDisplayData()
                    If displayData.GetTerminatorCount >= 2 Then
                        displayData.GetTerminatorAtIndex(0, terminatorType, terminatorFlag, x1, y1, z1, termValue1, termValue2, termValue3, termValue4, termValue5, termValue6, termValue7)
                        displayData.GetTerminatorAtIndex(1, terminatorType, terminatorFlag, x2, y2, z2, termValue1, termValue2, termValue3, termValue4, termValue5, termValue6, termValue7)

                        If Pres3d Then
                            VectorDir = Calc3dVectorDirection(x1, y1, z1, x2, y2, z2)
                        Else
                            VectorDir = CalcVectorDirection(x1, y1, x2, y2)
                        End If
                    End If

                ElseIf seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igRadialDimension Then
                    ' Radial dimensions take the "right" branch, placing the break at the end of
                    ' the text.
                    VectorDir = 0
                End If

                ' Break at the beginning of text when the line runs leftward or downward,
                ' otherwise at the end, so the value lands on the left of the screen either way.
                Select Case VectorDir
                    Case -1 ' No direction found
                    Case 3 To 6 ' Arrow left
                        seDim.BreakPosition = SolidEdgeFrameworkSupport_VALRETIA.DimBreakPositionConstants.igBegText
                        TextHeight = seDim.Style.Height
                        ' Break distance is the style text height divided by 1000; a height of 3.5
                        ' gives 0.0035.
                        seDim.BreakDistance = TextHeight / 1000

                    Case 0 To 2, 7 ' Arrow right
                        seDim.BreakPosition = SolidEdgeFrameworkSupport_VALRETIA.DimBreakPositionConstants.igEndText
                        TextHeight = seDim.Style.Height
                        seDim.BreakDistance = TextHeight / 1000
                End Select

            ' Mirror of ValueLeft: the same direction classes select the opposite break position.
            Case DimFunctions.ValueRight
                Dim TextHeight As Double
                Dim VectorDir As Short = -1
                If seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igLinearDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igCircularDiameterDimension Then
                    seDim.Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igTermDisp_None
                    seDim.Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igProjDisp_NoProjection
                    Dim displayData As SolidEdgeFrameworkSupport_VALRETIA.DisplayData
                    Dim terminatorType As SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants
                    Dim terminatorFlag As Boolean

                    Dim x1 As Double
                    Dim y1 As Double
                    Dim z1 As Double
                    Dim x2 As Double
                    Dim y2 As Double
                    Dim z2 As Double

                    Dim termValue1 As Double
                    Dim termValue2 As Double
                    Dim termValue3 As Double
                    Dim termValue4 As Double
                    Dim termValue5 As Double
                    Dim termValue6 As Double
                    Dim termValue7 As Double

                    displayData = seDim.GetDisplayData()
                    If displayData.GetTerminatorCount >= 2 Then
                        displayData.GetTerminatorAtIndex(0, terminatorType, terminatorFlag, x1, y1, z1, termValue1, termValue2, termValue3, termValue4, termValue5, termValue6, termValue7)
                        displayData.GetTerminatorAtIndex(1, terminatorType, terminatorFlag, x2, y2, z2, termValue1, termValue2, termValue3, termValue4, termValue5, termValue6, termValue7)
                        If Pres3d Then
                            VectorDir = Calc3dVectorDirection(x1, y1, z1, x2, y2, z2)
                        Else
                            VectorDir = CalcVectorDirection(x1, y1, x2, y2)
                        End If
                    End If

                ElseIf seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igRadialDimension Then
                    VectorDir = 0
                End If

                Select Case VectorDir
                    Case -1 ' No direction found
                    Case 3 To 6 ' Arrow left
                        seDim.BreakPosition = SolidEdgeFrameworkSupport_VALRETIA.DimBreakPositionConstants.igEndText
                        TextHeight = seDim.Style.Height
                        seDim.BreakDistance = TextHeight / 1000

                    Case 0 To 2, 7 ' Arrow right
                        seDim.BreakPosition = SolidEdgeFrameworkSupport_VALRETIA.DimBreakPositionConstants.igBegText
                        TextHeight = seDim.Style.Height
                        seDim.BreakDistance = TextHeight / 1000
                End Select

            ' Toggles the text background fill and brings the dimension to the front so the filled
            ' background draws over other geometry.
            Case DimFunctions.ValueBackground
                ' Toggle status
                seDim.Style.TextAutoFillBackground = Not seDim.Style.TextAutoFillBackground
                seDim.BringToFront()

            ' Toggle for a diameter symbol. On linear dimensions "%DI" is added only when the
            ' prefix is empty and removed only when it is exactly "%DI", so any other prefix is
            ' left alone. Radial, radial diameter and circular diameter types toggle automatic
            ' suppression instead, symmetric diameter types toggle their own symbol flag, and
            ' other types change nothing yet return True.
            Case DimFunctions.PrefixDiameter
                If seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igLinearDimension Then
                    If seDim.PrefixString = "" Then
                        seDim.PrefixString = "%DI"
                    ElseIf seDim.PrefixString = "%DI" Then
                        seDim.PrefixString = ""
                    End If
                ElseIf seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igRadialDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igRadialDiameterDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igCircularDiameterDimension Then
                    seDim.Style.AutoSuppressDiameter = Not seDim.Style.AutoSuppressDiameter
                ElseIf seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igSymmetricDiameterDimension Then
                    seDim.Style.SuppressSymmetricDiameterSymbol = Not seDim.Style.SuppressSymmetricDiameterSymbol
                End If

            ' Turns the diameter symbol off rather than toggling: clears a linear prefix outright,
            ' or forces automatic suppression on for the four diameter-capable types.
            Case DimFunctions.PrefixDiamOff
                If seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igLinearDimension Then
                    seDim.PrefixString = ""
                ElseIf seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igRadialDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igRadialDiameterDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igCircularDiameterDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igSymmetricDiameterDimension Then
                    seDim.Style.AutoSuppressDiameter = True
                End If

            ' Square prefix for linear dimensions, and for symmetric diameter dimensions only when
            ' the style places the symbol before the value.
            Case DimFunctions.PrefixSquare
                If seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igLinearDimension Then
                    seDim.PrefixString = "%SQ"
                ElseIf seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igSymmetricDiameterDimension And seDim.Style.SymbolPosition = SolidEdgeFrameworkSupport_VALRETIA.DimSymbolPositionConstants.igDimSymbolPositionBefore Then
                    seDim.PrefixString = "%SQ"
                Else
                    ' This DimFunction cannot be performed
                    DoOperation = False
                End If

            ' Prefix cases overwrite any existing prefix; they do not toggle and do not touch the
            ' suffix.
            Case DimFunctions.PrefixWidthFlats
                If seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igLinearDimension Then
                    seDim.PrefixString = "SW"
                Else
                    ' This DimFunction cannot be performed
                    DoOperation = False
                End If

            ' Tilde and system prefixes are written for every dimension type and always return
            ' True.
            Case DimFunctions.PrefixTilde
                seDim.PrefixString = "~"

            Case DimFunctions.PrefixSystem
                seDim.PrefixString = "Sys"

            ' Sphere diameter applies to linear and all diameter types; sphere radius only to
            ' radial dimensions.
            Case DimFunctions.PrefixSphereDiameter
                If seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igLinearDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igRadialDiameterDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igCircularDiameterDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igSymmetricDiameterDimension Then
                    seDim.PrefixString = "S%DI"
                Else
                    ' This DimFunction cannot be performed
                    DoOperation = False
                End If

            Case DimFunctions.PrefixSphereRadius
                If seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igRadialDimension Then
                    seDim.PrefixString = "S"
                Else
                    ' This DimFunction cannot be performed
                    DoOperation = False
                End If

            Case DimFunctions.PrefixArcLength
                If seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igArcLengthDimension Then
                    seDim.PrefixString = "%AL"
                Else
                    ' This DimFunction cannot be performed
                    DoOperation = False
                End If

            Case DimFunctions.PrefixDevelopedLength
                If seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igLinearDimension Then
                    seDim.PrefixString = "%IL"
                Else
                    ' This DimFunction cannot be performed
                    DoOperation = False
                End If

            ' Toggles between reference and nominal display; any display other than reference,
            ' such as tolerance, becomes reference.
            Case DimFunctions.ReferenceDim
                If seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimReferenceDisplay Then
                    seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimNominalDisplay
                Else
                    seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimReferenceDisplay
                End If

            ' Brackets count as set only when both the prefix and the suffix match; otherwise both
            ' are overwritten with brackets. Either way inspection is turned off and the display
            ' returns to nominal.
            Case DimFunctions.BaseSizeDim
                If seDim.PrefixString = "[" And seDim.SuffixString = "]" Then
                    seDim.PrefixString = ""
                    seDim.SuffixString = ""
                Else
                    seDim.PrefixString = "["
                    seDim.SuffixString = "]"
                End If
                seDim.Inspection = False
                seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimNominalDisplay

            ' Leaves basic display and removes brackets before toggling inspection, so inspection
            ' never ends up combined with those two base-size forms.
            Case DimFunctions.InspectionDim
                If seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimBasicDisplay Then
                    seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimNominalDisplay
                End If
                If seDim.PrefixString = "[" And seDim.SuffixString = "]" Then
                    seDim.PrefixString = ""
                    seDim.SuffixString = ""
                End If
                seDim.Inspection = Not seDim.Inspection

            ' Clears all four text fields and inspection, then toggles between basic and nominal
            ' display.
            Case DimFunctions.BaseDim
                seDim.SuperfixString = ""
                seDim.SubfixString = ""
                seDim.PrefixString = ""
                seDim.SuffixString = ""
                seDim.Inspection = False
                If seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimBasicDisplay Then
                    seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimNominalDisplay
                Else
                    seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimBasicDisplay
                End If

            ' Replaces the value with "=" through the override string after clearing all
            ' surrounding texts and the not-to-scale symbol. ReferenceEqual below does the same
            ' with "(=)" but excludes circular diameter dimensions.
            Case DimFunctions.Equal
                If seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igLinearDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igAngularDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igArcLengthDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igArcAngleDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igCircularDiameterDimension Then
                    seDim.SuperfixString = ""
                    seDim.SubfixString = ""
                    seDim.PrefixString = ""
                    seDim.SuffixString = ""
                    seDim.OverrideString = "="
                    seDim.Style.NTSSymbol = SolidEdgeFrameworkSupport_VALRETIA.DimNTSTypeConstants.igDimNTSNone
                Else
                    ' This DimFunction cannot be performed
                    DoOperation = False
                End If

            Case DimFunctions.ReferenceEqual
                If seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igLinearDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igAngularDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igArcLengthDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igArcAngleDimension Then
                    seDim.SuperfixString = ""
                    seDim.SubfixString = ""
                    seDim.PrefixString = ""
                    seDim.SuffixString = ""
                    seDim.OverrideString = "(=)"
                    seDim.Style.NTSSymbol = SolidEdgeFrameworkSupport_VALRETIA.DimNTSTypeConstants.igDimNTSNone
                Else
                    ' This DimFunction cannot be performed
                    DoOperation = False
                End If

            ' Switches to hole callout display for diameter, linear and radial types, first
            ' dropping a "%TS" prefix if present; any other prefix stays.
            Case DimFunctions.HoleCallout
                If seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igRadialDiameterDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igCircularDiameterDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igLinearDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igRadialDimension Then
                    If seDim.PrefixString = "%TS" Then
                        seDim.PrefixString = ""
                    End If
                    seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimHoleCalloutDisplay
                Else
                    ' This DimFunction cannot be performed
                    DoOperation = False
                End If

            ' Suffix cases overwrite the whole suffix and apply to every dimension type; PostXn
            ' writes whatever Suffix GenerateCountStrings last produced.
            Case DimFunctions.PostX2
                seDim.SuffixString = "(2x)"

            Case DimFunctions.PostX4
                seDim.SuffixString = "(4x)"

            Case DimFunctions.PostXn
                seDim.SuffixString = Suffix

            Case DimFunctions.MinDim
                seDim.SuffixString = "min"

            Case DimFunctions.MaxDim
                seDim.SuffixString = "max"

            Case DimFunctions.X45Deg
                seDim.SuffixString = "x45°"

            ' Uses CurrentRepeatCount, not a fixed 2, so this case, MultiplyX4 and MultiplyXn
            ' produce the same text for the same shared count. A repeat-count display is switched
            ' back to nominal so the composed prefix and suffix are shown with the plain value.
            Case DimFunctions.MultiplyX2
                If seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igAngularDimension Then
                    ' The angular value is divided by the count and converted from radians to
                    ' degrees: a value of PI/2 with count 3 gives 30, shown as "3 x 30° ( =" with
                    ' DoSum set.
                    seDim.PrefixString = String.Format(PrefixFormatAng, CurrentRepeatCount, seDim.Value / CurrentRepeatCount * 180 / PI)
                    seDim.SuffixString = Suffix
                    If seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimRepeatCountDisplay Then
                        seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimNominalDisplay
                    End If
                ElseIf seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igLinearDimension Then
                    ' The linear value is multiplied by 1000 before division: a value of 0.1 with
                    ' count 4 gives 25, shown as "4 x 25 ( =" with DoSum set.
                    seDim.PrefixString = String.Format(PrefixFormat, CurrentRepeatCount, seDim.Value * 1000 / CurrentRepeatCount)
                    seDim.SuffixString = Suffix
                    If seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimRepeatCountDisplay Then
                        seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimNominalDisplay
                    End If
                ElseIf seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igRadialDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igRadialDiameterDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igCircularDiameterDimension Then
                    ' Radial and diameter types get only the plain "count x" prefix; their suffix
                    ' is not touched.
                    seDim.PrefixString = Prefix
                    If seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimRepeatCountDisplay Then
                        seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimNominalDisplay
                    End If
                Else
                    ' This DimFunction cannot be performed
                    DoOperation = False
                End If

            ' Same logic as MultiplyX2, using the shared count.
            Case DimFunctions.MultiplyX4
                If seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igAngularDimension Then
                    seDim.PrefixString = String.Format(PrefixFormatAng, CurrentRepeatCount, seDim.Value / CurrentRepeatCount * 180 / PI)
                    seDim.SuffixString = Suffix
                    If seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimRepeatCountDisplay Then
                        seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimNominalDisplay
                    End If
                ElseIf seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igLinearDimension Then
                    seDim.PrefixString = String.Format(PrefixFormat, CurrentRepeatCount, seDim.Value * 1000 / CurrentRepeatCount)
                    seDim.SuffixString = Suffix
                    If seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimRepeatCountDisplay Then
                        seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimNominalDisplay
                    End If
                ElseIf seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igRadialDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igRadialDiameterDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igCircularDiameterDimension Then
                    seDim.PrefixString = Prefix
                    If seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimRepeatCountDisplay Then
                        seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimNominalDisplay
                    End If
                Else
                    ' This DimFunction cannot be performed
                    DoOperation = False
                End If

            ' Same logic as MultiplyX2; the count comes from the latest non-full-circle
            ' GenerateCountStrings call.
            Case DimFunctions.MultiplyXn
                If seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igAngularDimension Then
                    seDim.PrefixString = String.Format(PrefixFormatAng, CurrentRepeatCount, seDim.Value / CurrentRepeatCount * 180 / PI)
                    seDim.SuffixString = Suffix
                    If seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimRepeatCountDisplay Then
                        seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimNominalDisplay
                    End If
                ElseIf seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igLinearDimension Then
                    seDim.PrefixString = String.Format(PrefixFormat, CurrentRepeatCount, seDim.Value * 1000 / CurrentRepeatCount)
                    seDim.SuffixString = Suffix
                    If seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimRepeatCountDisplay Then
                        seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimNominalDisplay
                    End If
                ElseIf seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igRadialDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igRadialDiameterDimension Or seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igCircularDiameterDimension Then
                    seDim.PrefixString = Prefix
                    If seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimRepeatCountDisplay Then
                        seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimNominalDisplay
                    End If
                Else
                    ' This DimFunction cannot be performed
                    DoOperation = False
                End If

            ' Only angular dimensions. The per-item angle is 360 divided by RepeatCount360, so a
            ' count of 8 shows "8 x 45°" followed by the full-circle suffix.
            Case DimFunctions.MultiplyXnFullCircle
                If seDimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igAngularDimension Then
                    seDim.PrefixString = String.Format(PrefixFormatAng, RepeatCount360, 360 / RepeatCount360)
                    seDim.SuffixString = Suffix
                    ' Unlike the other multiply cases, this one sets repeat-count display and a
                    ' one-sided right terminator and projection.
                    seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimRepeatCountDisplay
                    seDim.Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igTermDisp_Right
                    seDim.Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igProjDisp_Right
                Else
                    ' This DimFunction cannot be performed
                    DoOperation = False
                End If

            ' Each partial reset clears one area: the prefix, the display type with background and
            ' override, or the suffix.
            Case DimFunctions.ResetPrefix
                seDim.PrefixString = ""

            Case DimFunctions.ResetDim
                seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimNominalDisplay
                seDim.Style.TextAutoFillBackground = False
                seDim.OverrideString = ""

            Case DimFunctions.ResetPostfix
                seDim.SuffixString = ""

            ' Returns the dimension to a bare nominal state: all text fields, inspection, override
            ' and not-to-scale symbol cleared, arrows on both ends, standard symbol position, no
            ' background fill, TerminatorPosition False and empty tolerance strings.
            Case DimFunctions.ResetAll
                seDim.SuperfixString = ""
                seDim.SubfixString = ""
                seDim.SubfixString2 = ""
                seDim.PrefixString = ""
                seDim.SuffixString = ""
                seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimNominalDisplay
                seDim.Inspection = False
                seDim.OverrideString = ""
                seDim.Style.NTSSymbol = SolidEdgeFrameworkSupport_VALRETIA.DimNTSTypeConstants.igDimNTSNone
                seDim.Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermArrow
                seDim.Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermArrow
                seDim.Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igTermDisp_None
                seDim.Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igProjDisp_NoProjection
                seDim.Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermArrow
                seDim.Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTermArrow
                seDim.Style.SymbolPosition = SolidEdgeFrameworkSupport_VALRETIA.DimSymbolPositionConstants.igDimSymbolPositionStandard
                seDim.Style.TextAutoFillBackground = False
                seDim.TerminatorPosition = False
                seDim.PrimaryUpperTolerance = ""
                seDim.PrimaryToleranceSymbol = ""
                seDim.PrimaryLowerTolerance = ""

            ' Back to nominal display, also dropping a matching bracket pair so base-size styling
            ' does not survive.
            Case DimFunctions.DimValueNominal
                seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimNominalDisplay
                If seDim.PrefixString = "[" And seDim.SuffixString = "]" Then
                    seDim.PrefixString = ""
                    seDim.SuffixString = ""
                End If

            ' Switches between plain and signed tolerance forms. It first checks that the current
            ' display is one the switch may start from and that at least one tolerance string is
            ' present; if not it beeps and returns False.
            Case DimFunctions.DimValueTolerance
                ' The two unit-tolerance display types count as valid starting points only when
                ' this setting exceeds 1; otherwise only nominal and tolerance display qualify.
                If VALRETIATool.SolidEdgeMPack > 1 Then
                    RetVal = seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimNominalDisplay Or seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimToleranceDisplay Or seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimAlphaUnitToleranceDisplay Or seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimUnitToleranceDisplay
                Else
                    RetVal = seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimNominalDisplay Or seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimToleranceDisplay
                End If
                If RetVal Then
                    ' Fails only when both tolerance strings are null or empty; one present
                    ' tolerance is enough.
                    RetVal = Not (String.IsNullOrEmpty(SelectedDim.PrimaryUpperTolerance) And String.IsNullOrEmpty(SelectedDim.PrimaryLowerTolerance))
                End If
                If RetVal Then
                    ' SubFunction 0 is plain tolerance, 1 signed alpha-unit tolerance, 2 unit
                    ' tolerance; any other value changes nothing and returns True. Each branch
                    ' does nothing if the display is already the target.
                    Select Case SubFunction
                        Case 0
                            ' From either unit form, UnitToAlphaTol strips "±" and ends in
                            ' tolerance display. From nominal, leading "+" and "-" signs are
                            ' stripped before switching, as plain display carries no signs.
                            If seDim.DisplayType <> SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimToleranceDisplay Then
                                If seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimAlphaUnitToleranceDisplay Or seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimUnitToleranceDisplay Then
                                    UnitToAlphaTol(SelectedDim)
                                Else
                                    RemoveAlphaTolSigns(SelectedDim)
                                    seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimToleranceDisplay
                                End If
                            End If
                        ' Unit to alpha-unit is a display change only. From nominal or tolerance,
                        ' AlphaToUnitTol adds explicit signs and sets alpha-unit display itself;
                        ' if a tolerance does not parse as a number it beeps and returns False
                        ' with the dimension unchanged.
                        Case 1
                            If seDim.DisplayType <> SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimAlphaUnitToleranceDisplay Then
                                If seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimUnitToleranceDisplay Then
                                    seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimAlphaUnitToleranceDisplay
                                ElseIf Not AlphaToUnitTol(SelectedDim) Then
                                    DoOperation = False
                                    Beep()
                                End If
                            End If
                        ' Same conversion as case 1 when starting from nominal or tolerance,
                        ' followed by a switch to unit display.
                        Case 2
                            If seDim.DisplayType <> SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimUnitToleranceDisplay Then
                                If seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimAlphaUnitToleranceDisplay Then
                                    seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimUnitToleranceDisplay
                                ElseIf AlphaToUnitTol(SelectedDim) Then
                                    seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimUnitToleranceDisplay
                                Else
                                    DoOperation = False
                                    Beep()
                                End If
                            End If
                    End Select
                Else
                    DoOperation = False
                    Beep()
                End If

            ' Switches to a tolerance-class form picked by SubFunction 0 to 3. The dimension must
            ' already be in nominal, tolerance or one of the three class displays.
            Case DimFunctions.DimValueTolClass
                RetVal = seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimNominalDisplay Or seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimToleranceDisplay Or seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimClassDisplay Or seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimClassToleranceDisplay Or seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimClassLimitDisplay
                If RetVal Then
                    If seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimNominalDisplay Then
                        ' From nominal the dimension needs a tolerance symbol and at least one
                        ' class string. Standard limit-and-fit tolerance is turned on even when
                        ' this check fails, before the result is tested.
                        RetVal = seDim.PrimaryToleranceSymbol <> "" And (seDim.ShaftClassString <> "" Or seDim.HoleClassString <> "")
                        seDim.UseStandardLimitAndFitTolerance = True
                    ElseIf seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimToleranceDisplay Then
                        ' From the other allowed displays the switch is allowed only if standard
                        ' limit-and-fit tolerance is already on.
                        RetVal = seDim.UseStandardLimitAndFitTolerance
                    Else
                        RetVal = seDim.UseStandardLimitAndFitTolerance
                    End If
                End If
                If RetVal Then
                    Select Case SubFunction
                        Case 0
                            seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimClassDisplay
                        Case 1
                            seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimToleranceDisplay
                        Case 2
                            seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimClassToleranceDisplay
                        Case 3
                            seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimClassLimitDisplay
                    End Select
                Else
                    DoOperation = False
                    Beep()
                End If

            ' Fit forms need more than class forms: from nominal, both shaft and hole class
            ' strings must be set as well as the tolerance symbol. SubFunction 0 to 2 picks fit,
            ' fit-tolerance or fit-limit display; other values change nothing.
            Case DimFunctions.DimValueHoleShaft
                RetVal = seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimNominalDisplay Or seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimFitDisplay Or seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimFitToleranceDisplay Or seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimFitLimitDisplay
                If RetVal Then
                    If seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimNominalDisplay Then
                        RetVal = seDim.PrimaryToleranceSymbol <> "" And seDim.ShaftClassString <> "" And seDim.HoleClassString <> ""
                        seDim.UseStandardLimitAndFitTolerance = True
                    Else
                        RetVal = seDim.UseStandardLimitAndFitTolerance
                    End If
                End If
                If RetVal Then
                    Select Case SubFunction
                        Case 0
                            seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimFitDisplay
                        Case 1
                            seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimFitToleranceDisplay
                        Case 2
                            seDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimFitLimitDisplay
                    End Select
                Else
                    DoOperation = False
                    Beep()
                End If

            ' Any code without its own case shows a message box and returns False.
            Case Else
                DoOperation = False

                MsgBox("Wat is?")
        End Select

        ' Result is DoOperation, which stays True unless a case cleared it.
        SetDim = DoOperation

    End Function

    ''' <summary>
    ''' Returns tool-tip text only for the two variable-count multiply codes, passing the count from
    ''' the tool's private options so the text can show it. Every other code returns an empty
    ''' string, so callers can test for "" to fall back to their standard tool tip.
    ''' </summary>
    Public Function GetSpecialToolTip(Func As DimFunctions, TNls As VALRETIA.Framework.Text.NLS) As String
        Dim ThisString As String, Nr As Integer
        If Func = DimFunctions.MultiplyXn Then
            With CType(VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)), ToolPrivateProperties)
                Dim num As String = .DimCountNumber
                ' The key is "ToolTips.Button" plus the enum value as four digits, so MultiplyXn
                ' (1202) looks up "ToolTips.Button1202" and MultiplyXnFullCircle uses
                ' "ToolTips.Button1203".
                ThisString = VALRETIATool.ToolNls.GetNLString("ToolTips.Button" & Format(CInt(Func), "0000"), Nr, num)
            End With
        ElseIf Func = DimFunctions.MultiplyXnFullCircle Then
            With CType(VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)), ToolPrivateProperties)
                Dim num As String = .DimCount360Number
                ThisString = VALRETIATool.ToolNls.GetNLString("ToolTips.Button" & Format(CInt(Func), "0000"), Nr, num)
            End With
        Else
            ThisString = ""
        End If
        Return ThisString
    End Function

#Region "Private DimFunctions"
    ''' <summary>
    ''' Rewrites both tolerance strings with explicit signs and switches the dimension to alpha-unit
    ''' tolerance display, returning True. If either non-empty tolerance fails to parse, it returns
    ''' False and changes nothing. An empty tolerance stays empty.
    ''' </summary>
    Private Function AlphaToUnitTol(ByVal SelectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension) As Boolean
        ' Returns false if cannot do operation
        Dim MinDimValue As Double
        Dim MaxDimValue As Double
        Dim MinDimText As String = "", MaxDimText As String = ""
        Dim MinToleranceSign As String = "", MaxToleranceSign As String = ""
        Dim MinToleranceError As Boolean = False, MaxToleranceError As Boolean = False

        If String.IsNullOrEmpty(SelectedDim.PrimaryUpperTolerance) Then
            MaxDimText = ""
        Else
            Try
                ' Parses with the current culture first, then retries with the invariant culture,
                ' so both "0,05" and "0.05" can succeed depending on the machine's settings; only
                ' failure of both parses sets the error flag.
                MaxDimValue = CDbl(SelectedDim.PrimaryUpperTolerance)
            Catch ex As Exception
                Try
                    MaxDimValue = Double.Parse(SelectedDim.PrimaryUpperTolerance, System.Globalization.CultureInfo.InvariantCulture)
                Catch ex2 As Exception
                    MaxToleranceError = True
                End Try
            End Try
            ' A leading character other than "+" or "-" means the text was unsigned, so the upper
            ' tolerance defaults to "+"; the lower one below defaults to "-".
            MaxToleranceSign = SelectedDim.PrimaryUpperTolerance.Substring(0, 1)
            If Not (MaxToleranceSign = "+" Or MaxToleranceSign = "-") Then
                MaxToleranceSign = "+"
            End If
            ' Negative values already carry their own minus from Format. Otherwise the sign is
            ' prepended: "0.05" becomes "+0.05", and "#0.0##" keeps one to three decimals, so
            ' 0.12345 becomes "0.123".
            If MaxDimValue < 0 Then
                MaxDimText = Format(MaxDimValue, "#0.0##")
            Else
                MaxDimText = MaxToleranceSign & Format(MaxDimValue, "#0.0##")
            End If
        End If

        If String.IsNullOrEmpty(SelectedDim.PrimaryLowerTolerance) Then
            MinDimText = ""
        Else
            Try
                MinDimValue = CType(SelectedDim.PrimaryLowerTolerance, Double)
            Catch ex As Exception
                Try
                    MinDimValue = Double.Parse(SelectedDim.PrimaryLowerTolerance, System.Globalization.CultureInfo.InvariantCulture)
                Catch ex2 As Exception
                    MinToleranceError = True
                End Try
            End Try
            MinToleranceSign = SelectedDim.PrimaryLowerTolerance.Substring(0, 1)
            If Not (MinToleranceSign = "+" Or MinToleranceSign = "-") Then
                MinToleranceSign = "-"
            End If
            ' An unsigned lower tolerance "0.02" becomes "-0.02", while "-0.02" parses as negative
            ' and is formatted with its own sign. An explicit "+0.01" keeps its plus.
            If MinDimValue < 0 Then
                MinDimText = Format(MinDimValue, "0.0##")
            Else
                MinDimText = MinToleranceSign & Format(MinDimValue, "#0.0##")
            End If
        End If
        ' Does not work for bolted nuts and holes
        If MinToleranceError Or MaxToleranceError Then
            ' Nothing is written when either side failed, so the caller's existing tolerances and
            ' display type are kept.
            AlphaToUnitTol = False
        Else
            ' Display type is set before the tolerance strings are written back.
            SelectedDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimAlphaUnitToleranceDisplay
            SelectedDim.PrimaryUpperTolerance = MaxDimText
            SelectedDim.PrimaryLowerTolerance = MinDimText
            AlphaToUnitTol = True
        End If
    End Function
    ''' <summary>
    ''' Turns either unit tolerance form into plain tolerance display, dropping a leading "±" from
    ''' each tolerance string. Any exception is caught and ignored, so a failure part-way leaves the
    ''' property writes already made in place.
    ''' </summary>
    Private Sub UnitToAlphaTol(ByVal SelectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension)
        ' Works for bolted nuts and holes
        Dim MinDimText As String, MaxDimText As String

        With SelectedDim
            Try
                ' Unit display is first switched to alpha-unit display, and the tolerance strings
                ' are read after that switch.
                If .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimUnitToleranceDisplay Then
                    .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimAlphaUnitToleranceDisplay
                End If
                MaxDimText = .PrimaryUpperTolerance()
                MinDimText = .PrimaryLowerTolerance()
                If Not String.IsNullOrEmpty(MaxDimText) Then
                    ' Only a leading "±" is removed: "±0.1" becomes "0.1"; "+" and "-" signs stay.
                    If MaxDimText.Substring(0, 1) = "±" Then
                        MaxDimText = MaxDimText.Substring(1)
                    End If
                End If
                If Not String.IsNullOrEmpty(MinDimText) Then
                    If MinDimText.Substring(0, 1) = "±" Then
                        MinDimText = MinDimText.Substring(1)
                    End If
                End If
                ' Display is switched to tolerance before writing the cleaned strings back.
                .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimToleranceDisplay
                .PrimaryUpperTolerance = MaxDimText
                .PrimaryLowerTolerance = MinDimText
            Catch ex As Exception

            End Try
        End With
    End Sub
    ''' <summary>
    ''' Drops a leading "+" from the upper tolerance and a leading "-" from the lower one, so "+0.1"
    ''' and "-0.05" become "0.1" and "0.05". A lower "+0.02" or an upper "-0.1" is kept as it is,
    ''' and empty strings are skipped.
    ''' </summary>
    Private Sub RemoveAlphaTolSigns(ByVal SelectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension)
        Dim TempStr As String
        With SelectedDim
            TempStr = .PrimaryUpperTolerance
            If Not String.IsNullOrEmpty(TempStr) Then
                If TempStr.StartsWith("+") Then .PrimaryUpperTolerance = TempStr.Substring(1)
            End If
            TempStr = .PrimaryLowerTolerance
            If Not String.IsNullOrEmpty(TempStr) Then
                If TempStr.StartsWith("-") Then .PrimaryLowerTolerance = TempStr.Substring(1)
            End If
        End With
    End Sub
#End Region

#Region " Calculations "

    ''' <summary>
    ''' Classifies the line from point 1 to point 2 into one of eight 45-degree classes by comparing
    ''' signs of the X and Y differences; the actual angle is not used. Comparisons are exact, so
    ''' (0,0) to (10,0) gives 0 but (0,0) to (10,0.0001) gives 1, and a near-vertical line flips
    ''' between 1 and 3 on the smallest X difference. Callers group the result into "left" (3 to 6)
    ''' and "right" (0 to 2 and 7).
    ''' </summary>
    Private Function CalcVectorDirection(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double) As Short
        ' Returns the direction as an integer number, clockwise (internal)
        ' -1 = error, 0 = horizontal to right, 1 = right up, 2 = vertical up, 3 = left up, etc.
        ' Horizontal is checked to be looking to the left, vertical up, etc.
        Dim Dir As Short = -1
        ' Worked cases: (0,0) to (10,5) gives 1, (10,0) to (0,0) gives 4, and (0,10) to (0,0)
        ' gives 6.
        If Y1 = Y2 And X1 < X2 Then
            Dir = 0
        ElseIf Y1 < Y2 And X1 < X2 Then
            Dir = 1
        ElseIf Y1 < Y2 And X1 = X2 Then
            Dir = 2
        ElseIf Y1 < Y2 And X1 > X2 Then
            Dir = 3
        ElseIf Y1 = Y2 And X1 > X2 Then
            Dir = 4
        ElseIf Y1 > Y2 And X1 > X2 Then
            Dir = 5
        ElseIf Y1 > Y2 And X1 = X2 Then
            Dir = 6
        ElseIf Y1 > Y2 And X1 < X2 Then
            Dir = 7
        Else
            ' Reached when both points coincide or a coordinate is NaN, since every comparison
            ' above is then false.
            Dir = -1
        End If
        CalcVectorDirection = Dir
    End Function

    ''' <summary>
    ''' Uses the 2D classification only when both points lie within 1e-7 of the Z = 0 plane. Any
    ''' other point pair returns 1, which callers treat as the "right" direction.
    ''' </summary>
    Private Function Calc3dVectorDirection(X1 As Double, Y1 As Double, Z1 As Double, X2 As Double, Y2 As Double, Z2 As Double) As Short
        ' Returns the direction as an integer number, clockwise (internal)
        ' 0 = horizontal to right, 1 = right up, 2 = vertical up, 3 = left up, etc.
        ' Horizontal is checked to be looking to the left, vertical up, etc.
        Dim Dir As Short
        ' Z is ignored in the 2D branch, so two points differing only in Z fall through to -1
        ' there.
        If Abs(Z1) < 0.0000001 And Abs(Z2) < 0.0000001 Then
            ' Z coords OK, do as 2D
            Dir = CalcVectorDirection(X1, Y1, X2, Y2)
        Else
            ' Temporary: Anything else, set to continue
            Dir = 1
        End If
        Calc3dVectorDirection = Dir
    End Function
    ''' <summary>
    ''' Builds a readable "(x,y)-(x,y)" text for a segment from its two end points; Line3String
    ''' below does the same with a Z coordinate.
    ''' </summary>
    Private Function Line2String(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As String
        Line2String = Point2String(x1, y1) & "-" & Point2String(x2, y2)
    End Function
    Private Function Line3String(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double) As String
        Line3String = Point3String(x1, y1, z1) & "-" & Point3String(x2, y2, z2)
    End Function
    Private Function Point2String(ByVal x1 As Double, ByVal y1 As Double) As String
        Point2String = "(" & Distance2String(x1) & "," & Distance2String(y1) & ")"
    End Function
    Private Function Point3String(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double) As String
        Point3String = "(" & Distance2String(x1) & "," & Distance2String(y1) & "," & Distance2String(z1) & ")"
    End Function
    ''' <summary>
    ''' Scales by 1000 and formats with two decimals in the current culture: 0.0125 becomes "12.50",
    ''' so Point2String(0.0125, 0.5) gives "(12.50,500.00)".
    ''' </summary>
    Private Function Distance2String(ByVal val As Double) As String
        Distance2String = Format$(val * 1000, "0.00")
    End Function
#End Region

End Module
