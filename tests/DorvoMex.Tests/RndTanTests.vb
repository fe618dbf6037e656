''' <summary>
''' Intersection Point 2D through the tool's own path on the SE stand-in (the command, its picks and
''' SE_Draw), and the rules of Bibliothek_2d it rests on.
''' </summary>
Public Class RndTanTests
    ''' <summary>
    ''' The sheet has four lines. Edge1 is horizontal at y 0.1 from x 0.05 to 0.1, and Edge2 is
    ''' vertical at x 0.15 from y 0.15 to 0.2, so their extensions meet at (0.15, 0.1), which lies
    ''' on neither segment. The view sits at (0.1, 0.05) at scale 0.5 and holds two lines laid out
    ''' the same way.
    ''' </summary>
    Private Const Draft As String = "draft" & vbLf &
        "style name=Sichtbar width=0.0005 active=1" & vbLf &
        "sheet name=Sheet1" & vbLf &
        "line name=Edge1 x1=0.05 y1=0.1 x2=0.1 y2=0.1" & vbLf &
        "line name=Edge2 x1=0.15 y1=0.15 x2=0.15 y2=0.2" & vbLf &
        "line name=Cross1 x1=0.07 y1=0.02 x2=0.07 y2=0.06" & vbLf &
        "line name=Parallel1 x1=0.05 y1=0.25 x2=0.1 y2=0.25" & vbLf &
        "view name=View1 x=0.1 y=0.05 scale=0.5" & vbLf &
        "dvline name=ViewEdge1 x1=0.25 y1=0.1 x2=0.3 y2=0.1" & vbLf &
        "dvline name=ViewEdge2 x1=0.35 y1=0.15 x2=0.35 y2=0.2" & vbLf &
        "end" & vbLf

    ''' <summary>
    ''' This collects the text of every message box the tool shows during RunJob. Each box is
    ''' answered OK, so a test can assert on the messages that appeared.
    ''' </summary>
    Private ReadOnly _Messages As New List(Of String)

    ''' <summary>Starts the command on the draft and picks at each point (x, y; button 2 where x is negative).</summary>
    Private Function RunJob(ParamArray picks As Double()) As SEStandIn.DraftDocument
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllText(file, Draft)
        Dim app As New SEStandIn.Application()
        Dim doc As SEStandIn.DraftDocument = CType(app.Open(file), SEStandIn.DraftDocument)
        Dim tool As New DorvoMex.VALRETIATool()
        Dim appObj As Object = app
        ' The tool must initialise successfully before StartCommand is called; otherwise the
        ' command has nothing to run on.
        Assert.True(tool.InitializeToolEx("en-US", appObj, ""))
        tool.StartCommand(0, CObj(doc))
        _Messages.AddRange(Answering(DialogResult.OK, Sub()
                                                          For i As Integer = 0 To picks.Length - 1 Step 2
                                                              app.Commands.Last().StandInMouse.Pick("click", CShort(If(picks(i) < 0, 2, 1)), Math.Abs(picks(i)), picks(i + 1))
                                                          Next
                                                      End Sub))
        ' Marking the command done before TerminateTool ends it the way the host would.
        app.Commands.Last().Done = True
        tool.TerminateTool()
        IO.File.Delete(file)
        Return doc
    End Function

    ''' <summary>The sheet the tool draws on: the active sheet, or the drawing view's own sheet.</summary>
    Private Shared Function Target(doc As SEStandIn.DraftDocument, inView As Boolean) As SEStandIn.Sheet
        ' With inView set, the target is the own sheet of the first drawing view, where view lines
        ' live in view coordinates.
        Return CType(If(inView, doc.ActiveSheet.DrawingViews.Item(1).Sheet, doc.ActiveSheet), SEStandIn.Sheet)
    End Function

    Private Shared Function NewLines(doc As SEStandIn.DraftDocument, Optional inView As Boolean = False) As String()
        ' On the active sheet, the draft's four lines are skipped, so only lines the tool added
        ' remain. Invariant culture keeps the decimal point independent of the machine's culture.
        Return Target(doc, inView).Lines2d.Cast(Of SEStandIn.Line2d)().Skip(If(inView, 0, 4)).
            Select(Function(l) String.Format(Globalization.CultureInfo.InvariantCulture, "({0},{1})-({2},{3})", l.X1, l.Y1, l.X2, l.Y2)).ToArray()
    End Function

    Private Shared Function Relations(doc As SEStandIn.DraftDocument, Optional inView As Boolean = False) As String()
        ' Each relation is rendered as type, then object:key for both ends, so whole relation sets
        ' can be compared as strings.
        Return CType(Target(doc, inView).Relations2d, SEStandIn.Relations2d).Cast(Of SEStandIn.Relation2d)().
            Select(Function(r) r.RelationType & " " & r.Object1 & ":" & r.Key1 & " " & r.Object2 & ":" & r.Key2).ToArray()
    End Function

    <Fact>
    Public Sub TwoSheetLinesGetReferenceLinesToTheirIntersection()
        ' (0.075, 0.1) lies on Edge1 and (0.15, 0.175) on Edge2. The tool extends Edge1 from its
        ' end (0.1, 0.1) and Edge2 from its start (0.15, 0.15) to the meeting point (0.15, 0.1).
        ' The expected width 0.00025 is half of Sichtbar's 0.0005.
        Dim doc = RunJob(0.075, 0.1, 0.15, 0.175)
        Assert.Equal({"(0.1,0.1)-(0.15,0.1)", "(0.15,0.15)-(0.15,0.1)"}, NewLines(doc))
        Assert.Equal({"keypoint Line1:2 Line2:2", "keypoint Line1:1 Edge1:2", "keypoint Line2:1 Edge2:1", "colinear Edge1:0 Line1:0", "colinear Edge2:0 Line2:0"}, Relations(doc))
        Assert.Equal(0.00025, doc.LinearStyles.Item("Rundungstangente").Width, 10)
        Assert.Empty(_Messages)
    End Sub

    <Fact>
    Public Sub TwoLinesOfADrawingViewAreJoinedInTheView()
        ' The view maps its point (x, y) to (0.1 + x / 2, 0.05 + y / 2) on the sheet; the new lines go
        ' onto the view's own sheet, in view coordinates.
        Dim doc = RunJob(0.2375, 0.1, 0.275, 0.1375)
        ' Pick (0.2375, 0.1) maps to view point ((0.2375-0.1)*2, (0.1-0.05)*2) = (0.275, 0.1) on
        ' ViewEdge1. Pick (0.275, 0.1375) maps to (0.35, 0.175) on ViewEdge2. The lines therefore
        ' meet at (0.35, 0.1), and the view is updated once.
        Assert.Equal({"(0.3,0.1)-(0.35,0.1)", "(0.35,0.15)-(0.35,0.1)"}, NewLines(doc, True))
        Assert.Contains("colinear ViewEdge1:0 Line1:0", Relations(doc, True))
        Assert.Equal(1, CType(doc.ActiveSheet.DrawingViews.Item(1), SEStandIn.DrawingView).UpdateCount)
    End Sub

    <Fact>
    Public Sub ParallelLinesAndAnIntersectionOnASegmentDrawNothing()
        ' Edge1 and then Parallel1 are both horizontal, which gives the parallel message. The
        ' right click at x 0.3 starts over. Edge1 and then Cross1, which is vertical at x 0.07,
        ' meet at (0.07, 0.1), a point inside Edge1's segment, which gives the second message.
        Dim doc = RunJob(0.075, 0.1, 0.075, 0.25, -0.3, 0.3, 0.075, 0.1, 0.07, 0.04)
        Assert.Equal({"The lines are parallel: they have no intersection point.",
                      "The intersection point lies on one of the lines. Select two lines whose extensions meet."}, _Messages)
        Assert.Empty(NewLines(doc))
    End Sub

    <Fact>
    Public Sub TheSameLineTwiceIsRefusedAndARightClickStartsOver()
        ' The points (0.075, 0.1) and (0.06, 0.1) both lie on Edge1. After the right click, Edge2
        ' is picked first, so its reference line comes out first.
        Dim doc = RunJob(0.075, 0.1, 0.06, 0.1, -0.3, 0.3, 0.15, 0.175, 0.075, 0.1)
        Assert.Equal({"Select two different lines."}, _Messages)
        Assert.Equal({"(0.15,0.15)-(0.15,0.1)", "(0.1,0.1)-(0.15,0.1)"}, NewLines(doc))
    End Sub

    <Fact>
    Public Sub StartingOnADocumentThatIsNoDraftDoesNotFail()
        Dim file As String = Path.GetTempFileName()
        ' The file holds a part, so StartCommand receives a document that is not a draft. The test
        ' passes as long as nothing throws.
        IO.File.WriteAllText(file, "part documentnumber=P-1")
        Dim app As New SEStandIn.Application()
        Dim tool As New DorvoMex.VALRETIATool()
        Dim appObj As Object = app
        Assert.True(tool.InitializeToolEx("en-US", appObj, ""))
        tool.StartCommand(0, app.Open(file))
        IO.File.Delete(file)
    End Sub

    Private Shared Function P(x As Double, y As Double) As Point2
        Return New Point2 With {.x = x, .y = y}
    End Function

    <Fact>
    Public Sub ParallelLinesHaveNoIntersectionAndAPointBeyondASegmentTellsItsSide()
        Dim s As Point2
        Dim horizontal = V2LineThroughTwoPoints(P(0, 0), P(4, 0))
        ' The lines y = 0 and y = 1 are parallel and give False. The vertical line x = 6 meets y =
        ' 0 at (6, 0), and rounding to 12 places absorbs floating-point error.
        Assert.False(V2PointOfIntersectionLineLine(horizontal, V2LineThroughTwoPoints(P(0, 1), P(4, 1)), s))
        Assert.True(V2PointOfIntersectionLineLine(horizontal, V2LineThroughTwoPoints(P(6, 2), P(6, 3)), s))
        Assert.Equal({6.0, 0.0}, {Math.Round(s.x, 12), Math.Round(s.y, 12)})
        ' On the segment 0 to 1 from its first point; beyond it -1 on the first point's side, -2 on the other's.
        Assert.Equal(0.25, V2ParameterOfPointOnLineFromPointToPoint(P(1, 0), P(0, 0), P(4, 0)))
        Assert.Equal(-2.0, V2ParameterOfPointOnLineFromPointToPoint(s, P(0, 0), P(4, 0)))
        Assert.Equal(-1.0, V2ParameterOfPointOnLineFromPointToPoint(s, P(4, 0), P(0, 0)))
    End Sub
End Class
