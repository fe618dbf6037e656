' Finds the drawing frame and the title block rectangle on a Solid Edge draft sheet by inspecting
' the geometry of its background sheet. GetFrame tries loose lines and line strings first, then
' groups, then block occurrences. At each stage it looks for long horizontal and vertical lines on
' each side of the page and keeps the innermost one per side. GetTitleArea takes that frame and
' searches blocks, groups and finally single text boxes, balloons and lines for an area in the
' frame's lower part. The frame stages record the 1-based index of the group or block they used,
' so the title stages can skip that element, and each COM object fetched is passed to ReleaseCOM
' once it is no longer read.
Imports System.Runtime.InteropServices

Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports VALRETIA.Framework.Geometry
Imports VALRETIA.Framework.Math

Namespace Geometry

    ''' <summary>
    ''' Holds no state apart from the threshold field; the public functions drive the private
    ''' detectors, which share ReleaseCOM and the line classifiers.
    ''' </summary>
    Public Module DraftBoundary

        ''' <summary>
        ''' Fraction of the page size that a line or a group or block extent must reach to count as
        ''' a border candidate; on a 0.42 by 0.297 page, horizontal lines need at least 0.336 and
        ''' vertical lines at least 0.2376.
        ''' </summary>
        Private LENGTH_BORDER_THRESHOLD As Double = 0.8

        ''' <summary>
        ''' Get the frame (DIN 6771) of a drawing as a rectangle
        ''' </summary>
        ''' <param name="workSheet">The worksheet from the drawing</param>
        ''' <param name="FrameRect">(out) The global frame item inside the drawing</param>
        ''' <returns>TRUE - a border is available / FALSE - no border is available</returns>
        ''' <remarks></remarks>
        Public Function GetFrame(ByVal workSheet As Sheet, ByRef FrameRect As SE_2dArea) As Boolean
            ' The sheet setup supplies the page width and height that every detection stage
            ' compares against; it and the background are released at the end whichever stage
            ' succeeded.
            Dim thisSetup As SheetSetup = Nothing
            Dim thisBackground As Sheet = Nothing
            Dim workLines As Lines2d = Nothing
            Dim workLineStrings As LineStrings2d = Nothing
            Dim bResult As Boolean = False

            thisSetup = workSheet.SheetSetup
            If workSheet.BackgroundVisible Then

                thisBackground = workSheet.Background
                workLines = thisBackground.Lines2d
                workLineStrings = thisBackground.LineStrings2d
                ' Loose lines and line strings are tried first; a Nothing result means at least
                ' one side had no long enough axis-aligned line.
                FrameRect = GetDrawingFrameFromLines(workLines, workLineStrings, thisSetup.SheetWidth, thisSetup.SheetHeight)
                If FrameRect Is Nothing Then
                    bResult = False
                Else
                    bResult = True
                End If

                ' A rectangle matching the full sheet within 0.0001 is the sheet edge rather than
                ' a drawn frame, so it is rejected and the group and block stages still run; a
                ' 0.42 by 0.297 result on a 0.42 by 0.297 sheet falls through this way.
                If bResult AndAlso (MathExt.EqualWithTolerance(FrameRect.Width, thisSetup.SheetWidth, 0.0001) And MathExt.EqualWithTolerance(FrameRect.Height, thisSetup.SheetHeight, 0.0001)) Then
                    bResult = False
                End If

                ' The line collections are released before the fallbacks, which fetch their own
                ' collections from the background.
                ReleaseCOM(workLines)
                ReleaseCOM(workLineStrings)

                If bResult = False Then
                    'use first the groups
                    Dim workGroups As Groups = thisBackground.Groups
                    ' The group stage sets GroupIndex on the returned area, which
                    ' GetTitleRectFromGroups later reads to skip the frame group.
                    FrameRect = GetDrawingFrameFromGroups(workGroups, thisSetup.SheetWidth, thisSetup.SheetHeight)
                    If FrameRect Is Nothing Then
                        bResult = False
                    Else
                        bResult = True
                    End If
                    ReleaseCOM(workGroups)
                End If

                If bResult = False Then
                    'use blocks
                    Dim workBlocks As BlockOccurrences = thisBackground.BlockOccurrences
                    ' Block occurrences are the last resort; a hit carries BlockOccIndex for
                    ' GetTitleRectFromBlockOccs to skip.
                    FrameRect = GetDrawingFrameFromBlockOccs(workBlocks, thisSetup.SheetWidth, thisSetup.SheetHeight)
                    If FrameRect Is Nothing Then
                        bResult = False
                    Else
                        bResult = True
                    End If
                    ReleaseCOM(workBlocks)
                End If

            Else
                ' Without a visible background the whole sheet is handed back as the frame, yet
                ' the result is False, so callers get a usable rectangle but learn that no border
                ' was found.
                FrameRect = New SE_2dArea(0, 0, thisSetup.SheetWidth, thisSetup.SheetHeight)
                bResult = False
            End If

            ' thisBackground is still Nothing when the background was hidden; ReleaseCOM ignores
            ' Nothing.
            ReleaseCOM(thisBackground)
            ReleaseCOM(thisSetup)

            Return bResult
        End Function

        ''' <summary>
        ''' Get the drawing area of a title block of a drawing
        ''' </summary>
        ''' <param name="workSheet">The draw-sheet which contains the title area</param>
        ''' <param name="ClearanceTolerance">The clearance tolerance</param>
        ''' <param name="OverlapTolerance">The overlappping tolerance</param>
        ''' <param name="TitleRect">A reference to the detected title area</param>
        ''' <returns>True - else false</returns>
        ''' <remarks></remarks>
        Public Function GetTitleArea(ByVal workSheet As Sheet, FrameArea As SE_2dArea, ByVal ClearanceTolerance As Double, ByVal OverlapTolerance As Double, ByRef TitleRect As SE_2dArea) As Boolean
            ' Returns False without assigning TitleRect when the background is hidden; otherwise
            ' the three stages run in order until one yields an area.
            Dim bResult As Boolean = False

            Dim thisBackground As Sheet = Nothing
            Dim thisSetup As SheetSetup = workSheet.SheetSetup
            If workSheet.BackgroundVisible Then

                thisBackground = workSheet.Background
                ' These are written onto the caller's FrameArea object and stay there after the
                ' call; they are set before any nearness test is run on FrameArea.
                FrameArea.ClearanceTolerance = ClearanceTolerance
                FrameArea.OverlapTolerance = OverlapTolerance

                If bResult = False Then
                    'use all blocks (this method is the faster method)
                    Dim workBlocks As BlockOccurrences = thisBackground.BlockOccurrences
                    ' Blocks are tried before groups; the block search returns the largest
                    ' qualifying block near the frame's lower edge.
                    TitleRect = GetTitleRectFromBlockOccs(workBlocks, FrameArea)
                    If TitleRect Is Nothing Then
                        bResult = False
                    Else
                        bResult = True
                    End If
                    ReleaseCOM(workBlocks)

                End If

                If bResult = False Then
                    ' Lets try groups
                    Dim workGroups As Groups = thisBackground.Groups
                    TitleRect = GetTitleRectFromGroups(workGroups, FrameArea)
                    If TitleRect Is Nothing Then
                        bResult = False
                    Else
                        bResult = True
                    End If
                    ReleaseCOM(workGroups)
                End If


                If bResult = False Then
                    ' try foot rectangle without blocks/groups
                    Dim SearchFootArea As New SE_2dArea(FrameArea.XMin + 5 / 1000, FrameArea.YMin, FrameArea.XMax, FrameArea.YMin + FrameArea.Height / 2)
                    ' GetTitleRectElements always returns a new area, so once this stage runs the
                    ' function returns True even if no element lay inside the band.
                    TitleRect = GetTitleRectElements(thisBackground, SearchFootArea)
                    If TitleRect Is Nothing Then
                        bResult = False
                    Else
                        bResult = True
                    End If
                End If

            End If 'Background Visible

            ReleaseCOM(thisBackground)
            ReleaseCOM(thisSetup)

            Return bResult
        End Function

        ''' <summary>
        ''' Collects every line and line-string segment and keeps the axis-aligned ones at least 80
        ''' percent of the page width or height. These are sorted into four side lists by which half
        ''' of the page they start in, and the frame is built from the innermost line of each list;
        ''' returns Nothing when any side has no candidate.
        ''' </summary>
        Private Function GetDrawingFrameFromLines(lines As Lines2d, lineStrings As LineStrings2d, PageWidth As Double, PageHeight As Double) As SE_2dArea
            Dim MyResult As SE_2dArea
            If lines Is Nothing And lineStrings Is Nothing Then
                MyResult = Nothing
            Else
                If lines.Count = 0 And lineStrings.Count = 0 Then
                    MyResult = Nothing
                Else
                    Dim TopBorderLines As New List(Of SELine2D)
                    Dim BottomBorderLines As New List(Of SELine2D)
                    Dim LeftBorderLines As New List(Of SELine2D)
                    Dim RightBorderLines As New List(Of SELine2D)
                    Dim CheckList As New List(Of SELine2D)

                    ' Item indices on the COM collections are 1-based, while CheckList is walked
                    ' 0-based in the loop below.
                    For I As Integer = 1 To lines.Count
                        CheckList.Add(New SELine2D(lines.Item(I)))
                    Next

                    For I As Integer = 1 To lineStrings.Count
                        ' Each polyline contributes one segment per consecutive vertex pair, so
                        ' its sides are tested like separate lines.
                        CheckList.AddRange(LinesFromLinestring(lineStrings.Item(I)))
                    Next


                    Dim tmpValue1 As Double
                    Dim tmpValue2 As Double
                    Dim IsVertical As Boolean
                    Dim IsHorizontal As Boolean

                    For I As Integer = 0 To CheckList.Count - 1
                        ' Diagonal and zero-length segments come back with both flags False and
                        ' are ignored.
                        LineVerticalOrHorizontal(CheckList(I), IsHorizontal, IsVertical)
                        If IsVertical Then 'Vertical
                            ' Vertical candidates are measured against the page height and
                            ' horizontal ones against the page width, so the thresholds swap
                            ' between portrait and landscape sheets.
                            If CheckList.Item(I).Length >= PageHeight * LENGTH_BORDER_THRESHOLD Then 'Possible Boundary!
                                CheckList.Item(I).GetStartPoint(tmpValue1, tmpValue2)
                                ' Only the start point decides the side: on a 0.42 wide page a
                                ' vertical line starting at x 0.01 goes to the left list and one
                                ' at x 0.41 to the right list.
                                If tmpValue1 < (PageWidth / 2) Then
                                    LeftBorderLines.Add(CheckList.Item(I))
                                Else
                                    RightBorderLines.Add(CheckList.Item(I))
                                End If
                            End If
                        ElseIf IsHorizontal Then
                            If CheckList.Item(I).Length >= PageWidth * LENGTH_BORDER_THRESHOLD Then  'Possible Boundary!
                                CheckList.Item(I).GetStartPoint(tmpValue1, tmpValue2)
                                ' Lines starting below half the page height go into TopBorderLines
                                ' and those above it into BottomBorderLines; the picks further
                                ' down rely on exactly this split.
                                If tmpValue2 < (PageHeight / 2) Then
                                    TopBorderLines.Add(CheckList.Item(I))
                                Else
                                    BottomBorderLines.Add(CheckList.Item(I))
                                End If
                            End If
                        End If 'Vertical or Horizontal
                    Next

                    ' All four lists must hold at least one candidate; a single empty side rejects
                    ' the whole line set.
                    If TopBorderLines.Count = 0 Or BottomBorderLines.Count = 0 Or LeftBorderLines.Count = 0 Or RightBorderLines.Count = 0 Then
                        MyResult = Nothing 'No Valide Boder-Lines found!
                    Else
                        'Sort Lines 
                        TopBorderLines.Sort(AddressOf CompareHorizontalList)
                        ' The SELine2D overloads of the comparers are chosen here, ordering
                        ' horizontal lines by start Y and vertical lines by start X, ascending.
                        BottomBorderLines.Sort(AddressOf CompareHorizontalList)
                        LeftBorderLines.Sort(AddressOf CompareVerticalList)
                        RightBorderLines.Sort(AddressOf CompareVerticalList)

                        ' After the ascending sorts, the Last of TopBorderLines and
                        ' LeftBorderLines and the First of BottomBorderLines and RightBorderLines
                        ' are the lines nearest the page centre; with lower lines at y 0.005 and
                        ' 0.010, the one at 0.010 becomes the inner frame edge.
                        Dim TempResult As New SE_2dArea()
                        TempResult.UseAreaInside = True

                        Dim AreaBorder As Area2D = Nothing

                        ' Seeding with the page centre gives the area a point before its XMin,
                        ' YMin and XMax are read in the following steps.
                        TempResult.AddPoint(PageWidth / 2, PageHeight / 2)
                        If TopBorderLines.Count > 0 Then
                            Dim tmp1Line As SELine2D = TopBorderLines.Last
                            AreaBorder = New Area2D()
                            AreaBorder.AddPoint(tmp1Line.StartX, tmp1Line.StartY) : AreaBorder.AddPoint(tmp1Line.EndX, tmp1Line.EndY)
                            tmp1Line = Nothing
                            ' Adds a point at the inner lower line's smallest Y, using the current
                            ' XMin as its X.
                            TempResult.AddPoint(TempResult.XMin, AreaBorder.YMin)
                        Else
                            TempResult.AddPoint(TempResult.XMin, 0)
                        End If

                        If BottomBorderLines.Count > 0 Then
                            Dim tmp1Line As SELine2D = BottomBorderLines.First
                            AreaBorder = New SE_2dArea()
                            AreaBorder.AddPoint(tmp1Line.StartX, tmp1Line.StartY) : AreaBorder.AddPoint(tmp1Line.EndX, tmp1Line.EndY)
                            tmp1Line = Nothing
                            ' The upper side uses the chosen line's largest Y, paired with the
                            ' current XMax.
                            TempResult.AddPoint(TempResult.XMax, AreaBorder.YMax)
                        Else
                            TempResult.AddPoint(TempResult.XMin, PageHeight)
                        End If

                        If LeftBorderLines.Count > 0 Then
                            Dim lastLine As SELine2D = LeftBorderLines.Last
                            AreaBorder = New SE_2dArea()
                            AreaBorder.AddPoint(lastLine.StartX, lastLine.StartY) : AreaBorder.AddPoint(lastLine.EndX, lastLine.EndY)
                            lastLine = Nothing
                            ' The left side uses the chosen line's smallest X at the current YMin.
                            TempResult.AddPoint(AreaBorder.XMin, TempResult.YMin)
                        Else
                            TempResult.AddPoint(0, TempResult.YMin)
                        End If

                        If RightBorderLines.Count > 0 Then
                            Dim firstLine As SELine2D = RightBorderLines.First
                            AreaBorder = New SE_2dArea()
                            AreaBorder.AddPoint(firstLine.StartX, firstLine.StartY) : AreaBorder.AddPoint(firstLine.EndX, firstLine.EndY)
                            firstLine = Nothing
                            ' The right side uses the chosen line's largest X at the current YMin.
                            TempResult.AddPoint(AreaBorder.XMax, TempResult.YMin)
                        Else
                            TempResult.AddPoint(PageWidth, TempResult.YMin)
                        End If

                        MyResult = TempResult
                    End If
                End If
            End If

            Return MyResult
        End Function

        ''' <summary>
        ''' GetVertices fills a flat array of x,y pairs, and each step of 2 joins one vertex to the
        ''' next. With 4 vertices the loop runs for i = 0, 2 and 4 and yields three segments; with 0
        ''' or 1 vertex the upper bound is negative and the list stays empty. No segment from the
        ''' last vertex back to the first is added.
        ''' </summary>
        Private Function LinesFromLinestring(LString As LineString2d) As List(Of SELine2D)
            Dim linecount As Integer = 0
            ' An empty Double array is passed in for GetVertices to replace with the vertex
            ' coordinates.
            Dim pointarray As Array = Array.CreateInstance(GetType(Double), 0)
            Dim linearray As New List(Of SELine2D)

            LString.GetVertices(linecount, pointarray)

            For i As Integer = 0 To (linecount * 2) - 4 Step 2
                linearray.Add(New SELine2D(pointarray(i), pointarray(i + 1), pointarray(i + 2), pointarray(i + 3)))
            Next

            Return linearray
        End Function

        ''' <summary>
        ''' Looks for the first group whose range covers at least 80 percent of the page in both
        ''' directions and whose own lines form a frame; the group's 1-based index is stored on the
        ''' result.
        ''' </summary>
        Private Function GetDrawingFrameFromGroups(groups As Groups, width As Double, height As Double) As SE_2dArea
            Dim result As SE_2dArea

            If groups Is Nothing Then
                result = Nothing
            Else
                If groups.Count = 0 Then
                    result = Nothing
                Else
                    Dim actGroup As Group = Nothing
                    Dim actLines As Lines2d = Nothing
                    Dim actLinestrings As LineStrings2d = Nothing
                    Dim aFrame As SE_2dArea = Nothing

                    For j As Integer = 1 To groups.Count
                        actGroup = groups.Item(j)
                        Dim x1 As Double, y1 As Double, x2 As Double, y2 As Double
                        ' Range yields the group's bounding box as two corners, and the test below
                        ' uses x2 - x1 and y2 - y1 as its extents.
                        actGroup.Range(x1, y1, x2, y2)
                        If (x2 - x1 >= width * LENGTH_BORDER_THRESHOLD) And (y2 - y1 >= height * LENGTH_BORDER_THRESHOLD) Then
                            actLines = actGroup.Lines2d
                            actLinestrings = actGroup.LineStrings2d

                            ' Only the group's own lines and line strings are searched, with the
                            ' page size still used for the length threshold and the side split.
                            aFrame = GetDrawingFrameFromLines(actLines, actLinestrings, width, height)
                            ReleaseCOM(actLines)
                            ReleaseCOM(actLinestrings)

                            If aFrame IsNot Nothing Then
                                ' GroupIndex is 1-based and is how the title search recognises
                                ' this group later.
                                aFrame.GroupIndex = j
                                Exit For
                            End If
                        End If


                        ReleaseCOM(actGroup)
                        actGroup = Nothing
                    Next
                    ' Releases the group still held when the loop left early through Exit For,
                    ' which skips the release inside the loop; after a full pass actGroup is
                    ' already Nothing.
                    ReleaseCOM(actGroup)

                    result = aFrame

                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' Same search as for groups, but the occurrence's size comes from an SE_2dArea built from
        ''' it and its geometry is read from its block view.
        ''' </summary>
        Private Function GetDrawingFrameFromBlockOccs(blocks As BlockOccurrences, width As Double, height As Double) As SE_2dArea
            Dim result As SE_2dArea

            If blocks Is Nothing Then
                result = Nothing
            Else
                If blocks.Count = 0 Then
                    result = Nothing
                Else
                    Dim actBlock As BlockOccurrence = Nothing
                    Dim actLines As Lines2d = Nothing
                    Dim actLinestrings As LineStrings2d = Nothing
                    Dim aFrame As SE_2dArea = Nothing

                    For j As Integer = 1 To blocks.Count
                        actBlock = blocks.Item(j)
                        ' The occurrence's extent is taken from the SE_2dArea constructor rather
                        ' than from a Range call.
                        Dim x1 As New SE_2dArea(actBlock)

                        If (x1.Width >= width * LENGTH_BORDER_THRESHOLD) And (x1.Height >= height * LENGTH_BORDER_THRESHOLD) Then
                            ' The lines of a block occurrence are read through its BlockView; the
                            ' view is released together with its collections.
                            Dim actView As BlockView = actBlock.BlockView
                            actLines = actView.Lines2d
                            actLinestrings = actView.LineStrings2d

                            aFrame = GetDrawingFrameFromLines(actLines, actLinestrings, width, height)
                            ReleaseCOM(actLines)
                            ReleaseCOM(actLinestrings)
                            ReleaseCOM(actView)

                            If aFrame IsNot Nothing Then
                                aFrame.BlockOccIndex = j
                                Exit For
                            End If
                        End If

                        ReleaseCOM(actBlock)
                        actBlock = Nothing
                    Next
                    ' Releases the occurrence still held when the loop left early through Exit
                    ' For.
                    ReleaseCOM(actBlock)

                    result = aFrame

                End If
            End If

            Return result
        End Function


        ''' <summary>
        ''' Orders lines by start Y ascending, for the horizontal side lists.
        ''' </summary>
        Private Function CompareHorizontalList(ByVal lineA As SELine2D, ByVal lineB As SELine2D) As Integer
            Dim CompareResult As Integer = 0
            CompareResult = lineA.StartY.CompareTo(lineB.StartY)
            Return CompareResult
        End Function

        ''' <summary>
        ''' Orders lines by start X ascending, for the vertical side lists.
        ''' </summary>
        Private Function CompareVerticalList(ByVal lineA As SELine2D, ByVal lineB As SELine2D) As Integer
            Dim CompareResult As Integer = 0
            CompareResult = lineA.StartX.CompareTo(lineB.StartX)
            Return CompareResult
        End Function

        ''' <summary>
        ''' Same start-Y ordering for native Line2d objects, reading each start point through the
        ''' COM interface.
        ''' </summary>
        Private Function CompareHorizontalList(ByVal lineA As SolidEdgeFrameworkSupport_VALRETIA.Line2d, ByVal lineB As SolidEdgeFrameworkSupport_VALRETIA.Line2d) As Integer
            Dim CompareResult As Integer = 0

            Dim _X1 As Double, _Y1 As Double
            lineA.GetStartPoint(_X1, _Y1)

            Dim _X2 As Double, _Y2 As Double
            lineB.GetStartPoint(_X2, _Y2)

            CompareResult = _Y1.CompareTo(_Y2)

            Return CompareResult
        End Function

        ''' <summary>
        ''' Same start-X ordering for native Line2d objects.
        ''' </summary>
        Private Function CompareVerticalList(ByVal lineA As SolidEdgeFrameworkSupport_VALRETIA.Line2d, ByVal lineB As SolidEdgeFrameworkSupport_VALRETIA.Line2d) As Integer
            Dim CompareResult As Integer = 0

            Dim _X1 As Double, _Y1 As Double
            lineA.GetStartPoint(_X1, _Y1)

            Dim _X2 As Double, _Y2 As Double
            lineB.GetStartPoint(_X2, _Y2)

            CompareResult = _X1.CompareTo(_X2)

            Return CompareResult
        End Function

        ''' <summary>
        ''' Get the drawing area of a title block of a drawing
        ''' </summary>
        ''' <param name="thisSheet">The draw-sheet which contains the title area</param>
        ''' <param name="SearchArea">The search area</param>
        ''' <returns>The search area of the title block</returns>
        ''' <remarks></remarks>
        Private Function GetTitleRectElements(thisSheet As Sheet, ByVal SearchArea As SE_2dArea) As SE_2dArea
            Dim AreaTitleBlock As New SE_2dArea() 'Save only the finding header area to get the right dimension of the area (the searching area is to big) 
            ' Anchors the result at the search area's lower right corner before any element area
            ' is added.
            AreaTitleBlock.AddPoint(SearchArea.XMax, SearchArea.YMin)

            Dim AreaElementToAdd As SE_2dArea = Nothing

            ' The search runs on the sheet passed in, which GetTitleArea supplies as the
            ' background sheet.
            Dim drawTextBoxes As TextBoxes = thisSheet.TextBoxes
            If drawTextBoxes.Count > 0 Then

                For i As Integer = 1 To drawTextBoxes.Count
                    AreaElementToAdd = New SE_2dArea(drawTextBoxes.Item(i))
                    ' Only text boxes for which SearchArea.IsAreaInside holds contribute to the
                    ' title area.
                    If SearchArea.IsAreaInside(AreaElementToAdd) Then
                        AreaTitleBlock.AddArea(AreaElementToAdd)
                    End If
                Next

            End If
            ReleaseCOM(drawTextBoxes)


            Dim drawBalloons As Balloons = thisSheet.Balloons
            Dim actBallon As Balloon = Nothing

            If drawBalloons.Count > 0 Then

                For i As Integer = 1 To drawBalloons.Count
                    actBallon = drawBalloons.Item(i)
                    ' Only balloons with Callout 1, no leader and no rotation are considered, and
                    ' their areas then pass the same inside test.
                    If (actBallon.Callout = 1) And (actBallon.Leader = False) And (actBallon.RotationAngle = 0) Then
                        AreaElementToAdd = New SE_2dArea(actBallon)
                        If SearchArea.IsAreaInside(AreaElementToAdd) Then
                            AreaTitleBlock.AddArea(AreaElementToAdd)
                        End If
                    End If
                    ReleaseCOM(actBallon)
                    actBallon = Nothing
                Next

            End If
            ReleaseCOM(actBallon)
            ReleaseCOM(drawBalloons)


            Dim datLines As Lines2d = thisSheet.Lines2d
            Dim actLine As SolidEdgeFrameworkSupport_VALRETIA.Line2d = Nothing
            Dim IsVertical As Boolean
            Dim IsHorizontal As Boolean


            If datLines.Count > 0 Then

                For i As Integer = 1 To datLines.Count
                    actLine = datLines.Item(i)

                    LineVerticalOrHorizontal(actLine, IsHorizontal, IsVertical)

                    ' Diagonal and zero-length lines are skipped, so only axis-aligned lines can
                    ' extend the title area.
                    If IsHorizontal Or IsVertical Then
                        AreaElementToAdd = New SE_2dArea(actLine)
                        If SearchArea.IsAreaInside(AreaElementToAdd) Then
                            AreaTitleBlock.AddArea(AreaElementToAdd)
                        End If
                    End If
                    ReleaseCOM(actLine)
                    actLine = Nothing
                Next

            End If
            ReleaseCOM(actLine)
            ReleaseCOM(datLines)


            Return AreaTitleBlock

        End Function


        ''' <summary>
        ''' Find the title area from BlockOccurrences (In this case, using the function ".Range" from the class BlockOccurrence)
        ''' </summary>
        ''' <param name="BlockOccOnSheet">The blocks on the sheet</param>
        ''' <param name="FrameArea">The area to check</param>
        ''' <returns>An SE_2dArea built from a block</returns>
        ''' <remarks>
        ''' </remarks>
        Private Function GetTitleRectFromBlockOccs(BlockOccOnSheet As BlockOccurrences, ByVal FrameArea As SE_2dArea) As SE_2dArea
            ' Returns Nothing for a missing or empty collection and when no block qualifies;
            ' otherwise returns the qualifying block with the largest area, tagged with its
            ' 1-based index.
            If BlockOccOnSheet Is Nothing Then
                GetTitleRectFromBlockOccs = Nothing
            Else
                If BlockOccOnSheet.Count = 0 Then
                    GetTitleRectFromBlockOccs = Nothing
                Else

                    Dim workBlock As BlockOccurrence = Nothing
                    Dim ListOfCorners As New List(Of SE_2dArea)
                    Dim FinalArea As SE_2dArea = Nothing
                    Dim ABlockRange As SE_2dArea = Nothing

                    For i = 1 To BlockOccOnSheet.Count
                        ' If RootBlock is available, then it will reject this in the Area - Lists (AreaRightLowerCorner and AreaRightLowerCornerOK)
                        If FrameArea.BlockOccIndex > 0 And FrameArea.BlockOccIndex = i Then
                            'RootBlock on frame - skip this
                        Else
                            'do the check
                            workBlock = BlockOccOnSheet.Item(i)
                            ' Blocks whose range is not a valid area are dropped without a
                            ' nearness test.
                            ABlockRange = New SE_2dArea(workBlock)

                            If ABlockRange.IsValidArea Then
                                Dim CornerResultVertical As SE_2dArea.VerticalNear
                                Dim CornerResultHorizontal As SE_2dArea.HorizontalNear
                                Dim AreaDistanceVertical As Double
                                Dim AreaDistanceHorizontal As Double

                                FrameArea.IsVerticalNear(ABlockRange, AreaDistanceVertical, CornerResultVertical)
                                FrameArea.IsHorizontalNear(ABlockRange, AreaDistanceHorizontal, CornerResultHorizontal)

                                ' A block qualifies when it sits near both the right and bottom
                                ' frame edges, or when it sits near the bottom and left edges and
                                ' spans the frame's width within 0.001, as a strip along the whole
                                ' lower edge would.
                                If (CornerResultVertical = SE_2dArea.VerticalNear.RightNear) And (CornerResultHorizontal = SE_2dArea.HorizontalNear.BottomNear) Then
                                    ABlockRange.BlockOccIndex = i
                                    ListOfCorners.Add(ABlockRange)
                                ElseIf (CornerResultHorizontal = SE_2dArea.HorizontalNear.BottomNear) And (CornerResultVertical = SE_2dArea.VerticalNear.LeftNear) And MathExt.EqualWithTolerance(ABlockRange.Width, FrameArea.Width, 0.001) Then
                                    ABlockRange.BlockOccIndex = i
                                    ListOfCorners.Add(ABlockRange)
                                End If
                            End If

                            ReleaseCOM(workBlock)
                            workBlock = Nothing
                        End If
                    Next
                    ReleaseCOM(workBlock)

                    ' Picks the candidate with the largest Area; the comparison is strict, so on a
                    ' tie the earlier block wins and a candidate with zero area is never chosen.
                    Dim maxArea As Double = 0
                    For Each item In ListOfCorners
                        If item.Area > maxArea Then
                            maxArea = item.Area
                            FinalArea = item
                        End If
                    Next

                    GetTitleRectFromBlockOccs = FinalArea
                End If
            End If
        End Function


        ''' <summary>
        ''' Find the title area from Groups (In this case, using the function ".Range" from the class Group)
        ''' </summary>
        ''' <param name="GroupsOnSheet">The groups to check</param>
        ''' <param name="FrameArea">The area to check</param>
        ''' <returns>An SE_2dArea built from a group</returns>
        ''' <remarks>
        ''' </remarks>
        Private Function GetTitleRectFromGroups(GroupsOnSheet As Groups, ByVal FrameArea As SE_2dArea) As SE_2dArea
            ' Works like the block search, but takes each group's extent from Range and accepts
            ' only the right-and-bottom corner rule.
            If GroupsOnSheet Is Nothing Then
                GetTitleRectFromGroups = Nothing
            Else
                If GroupsOnSheet.Count = 0 Then
                    GetTitleRectFromGroups = Nothing
                Else

                    Dim workGroup As Group = Nothing
                    Dim ListOfCorners As New List(Of SE_2dArea)
                    Dim FinalArea As SE_2dArea = Nothing
                    Dim AGroupRange As SE_2dArea = Nothing

                    For i = 1 To GroupsOnSheet.Count
                        ' If RootBlock is available, then it will reject this in One of the Area - Lists (AreaRightLowerCorner and AreaRightLowerCornerOK)
                        If FrameArea.GroupIndex > 0 And FrameArea.GroupIndex = i Then
                            'RootBlock on frame - skip this
                        Else
                            'do the check
                            workGroup = GroupsOnSheet.Item(i)
                            Dim x1 As Double, y1 As Double, x2 As Double, y2 As Double
                            workGroup.Range(x1, y1, x2, y2)
                            AGroupRange = New SE_2dArea(x1, y1, x2, y2)
                            If AGroupRange.IsValidArea Then
                                Dim CornerResultVertical As SE_2dArea.VerticalNear
                                Dim CornerResultHorizontal As SE_2dArea.HorizontalNear
                                Dim AreaDistanceVertical As Double
                                Dim AreaDistanceHorizontal As Double

                                FrameArea.IsVerticalNear(AGroupRange, AreaDistanceVertical, CornerResultVertical)
                                FrameArea.IsHorizontalNear(AGroupRange, AreaDistanceHorizontal, CornerResultHorizontal)

                                ' Unlike blocks, a group near the bottom and left edges is not
                                ' accepted even when it spans the full frame width.
                                If (CornerResultVertical = SE_2dArea.VerticalNear.RightNear) And (CornerResultHorizontal = SE_2dArea.HorizontalNear.BottomNear) Then
                                    AGroupRange.GroupIndex = i
                                    ListOfCorners.Add(AGroupRange)
                                End If

                            End If

                            ReleaseCOM(workGroup)
                            workGroup = Nothing
                        End If
                    Next
                    ReleaseCOM(workGroup)

                    ' The largest area wins, and ties keep the lower index.
                    Dim maxArea As Double = 0
                    For Each item In ListOfCorners
                        If item.Area > maxArea Then
                            maxArea = item.Area
                            FinalArea = item
                        End If
                    Next

                    GetTitleRectFromGroups = FinalArea
                End If
            End If
        End Function

        ''' <summary>
        ''' Releases the runtime callable wrapper of a COM object and ignores Nothing and managed
        ''' objects. The parameter is ByVal, so setting it to Nothing clears only the local copy,
        ''' which is why callers set their own variables to Nothing afterwards.
        ''' </summary>
        Private Sub ReleaseCOM(ByVal this As Object)
            If this IsNot Nothing AndAlso Marshal.IsComObject(this) Then
                Marshal.ReleaseComObject(this)
                this = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Classifies a native Line2d by comparing its endpoint coordinates within
        ''' GeometryBase.CompTolerance.
        ''' </summary>
        Private Sub LineVerticalOrHorizontal(line As SolidEdgeFrameworkSupport_VALRETIA.Line2d, ByRef IsHorizontal As Boolean, ByRef IsVertical As Boolean)
            IsHorizontal = False
            IsVertical = False

            Dim _X1 As Double, _Y1 As Double
            line.GetStartPoint(_X1, _Y1)

            Dim _X2 As Double, _Y2 As Double
            line.GetEndPoint(_X2, _Y2)

            IsVertical = MathExt.EqualWithTolerance(_X1, _X2, GeometryBase.CompTolerance)
            IsHorizontal = MathExt.EqualWithTolerance(_Y1, _Y2, GeometryBase.CompTolerance)

            ' Both flags are true only when start and end coincide within tolerance; such a
            ' point-like line is reported as neither, so it never becomes a border or title line.
            If IsHorizontal And IsVertical Then
                IsHorizontal = False
                IsVertical = False
            End If
        End Sub

        ''' <summary>
        ''' Same classification for the SELine2D copies used in frame detection.
        ''' </summary>
        Private Sub LineVerticalOrHorizontal(line As SELine2D, ByRef IsHorizontal As Boolean, ByRef IsVertical As Boolean)
            IsHorizontal = False
            IsVertical = False

            Dim _X1 As Double, _Y1 As Double
            line.GetStartPoint(_X1, _Y1)

            Dim _X2 As Double, _Y2 As Double
            line.GetEndPoint(_X2, _Y2)

            IsVertical = MathExt.EqualWithTolerance(_X1, _X2, GeometryBase.CompTolerance)
            IsHorizontal = MathExt.EqualWithTolerance(_Y1, _Y2, GeometryBase.CompTolerance)

            If IsHorizontal And IsVertical Then
                IsHorizontal = False
                IsVertical = False
            End If
        End Sub

        ''' <summary>
        ''' Managed copy of a line's endpoints and length, so the frame search can sort and select
        ''' segments from Line2d objects and from line-string vertices the same way.
        ''' </summary>
        Friend Class SELine2D
            Private x1 As Double
            Private y1 As Double
            Private x2 As Double
            Private y2 As Double
            ''' <summary>
            ''' Cached length, taken from the COM line's Length or computed from the endpoints.
            ''' </summary>
            Private l As Double

            Friend Sub New(StartX As Double, StartY As Double, EndX As Double, EndY As Double)
                x1 = StartX
                y1 = StartY
                x2 = EndX
                y2 = EndY
                ' For line-string segments the length is the straight distance between the
                ' endpoints; from 0,0 to 3,4 it is 5.
                l = New Point2D(x1, y1).DistanceBetweenPoints(New Point2D(x2, y2))
            End Sub

            Friend Sub New(SELine As SolidEdgeFrameworkSupport_VALRETIA.Line2d)
                SELine.GetStartPoint(x1, y1)
                SELine.GetEndPoint(x2, y2)
                ' The COM line's own Length is used as reported.
                l = SELine.Length
            End Sub

            Public Sub GetStartPoint(ByRef x As Double, ByRef y As Double)
                x = x1
                y = y1
            End Sub

            Public Sub GetEndPoint(ByRef x As Double, ByRef y As Double)
                x = x2
                y = y2
            End Sub

            Public ReadOnly Property StartX As Double
                Get
                    StartX = x1
                End Get
            End Property

            Public ReadOnly Property StartY As Double
                Get
                    StartY = y1
                End Get
            End Property

            Public ReadOnly Property EndX As Double
                Get
                    EndX = x2
                End Get
            End Property

            Public ReadOnly Property EndY As Double
                Get
                    EndY = y2
                End Get
            End Property

            Public ReadOnly Property Length As Double
                Get
                    Length = l
                End Get
            End Property

            ''' <summary>
            ''' Shows both endpoints with three decimals, for inspecting candidate lines.
            ''' </summary>
            Public Function ToString() As String
                ToString = String.Format("Line from {0:0.000},{1:0.000} to {2:0.000},{3:0.000}", x1, y1, x2, y2)
            End Function

        End Class
    End Module

End Namespace
