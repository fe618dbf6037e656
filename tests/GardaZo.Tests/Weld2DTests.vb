''' <summary>
''' Welding Beads 2D through the tool's own path on the SE stand-in: the command shows its form, the
''' bead size is typed, an element is picked (and a section in section mode), the mouse is moved to
''' a side and clicked; the beads are read back from the group on the sheet.
''' </summary>
Public Class Weld2DTests
    ''' <summary>The tool's working spacing for a 5 mm bead: 5 mm times the square root of 2.</summary>
    Private Const S As Double = 0.005 * 1.4142135623730951
    Private Const Tol As Double = 0.000001

    ''' <summary>Styles of a German template; a 100 mm line on y = 0, a circle r 20 mm, a quarter arc r 30 mm.</summary>
    Private Const Draft As String = "draft" & vbLf &
        "style name=Sichtbar width=0.00035 active=1" & vbLf & "style name=Verdeckt width=0.00025" & vbLf &
        "sheet name=Sheet1" & vbLf &
        "line name=L x1=0 y1=0 x2=0.1 y2=0" & vbLf &
        "circle name=C xc=0.3 yc=0 r=0.02" & vbLf &
        "arc name=A xc=0.2 yc=0.2 r=0.03 start=0 sweep=1.5707963267948966" & vbLf &
        "view name=V x=0.5 y=0.3 scale=0.5" & vbLf &
        "dvline name=DV x1=0 y1=0 x2=0.1 y2=0" & vbLf & "end" & vbLf

    ''' <summary>
    ''' Starts the command, types the size 5, runs the actions (click:x,y, move:x,y, check:Name) and
    ''' while the command still runs calls during; then ends the command.
    ''' </summary>
    Private Shared Function RunJob(actions As String(), Optional during As Action(Of SEStandIn.DraftDocument) = Nothing) As SEStandIn.DraftDocument
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllText(file, Draft)
        GardaZo.Weld2D.DoHidden = False : GardaZo.Weld2D.DoPartial = False
        Dim app As New SEStandIn.Application()
        Dim doc As SEStandIn.DraftDocument = CType(app.Open(file), SEStandIn.DraftDocument)
        Dim tool As New GardaZo.VALRETIATool()
        Assert.True(tool.InitializeToolEx("en-US", CObj(app), ""))
        tool.StartCommand(0, CObj(doc))
        Try
            Application.DoEvents()
            Dim form As Form = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Name = "frmSchweissnaht")
            form.Controls.Find("txtSize", True)(0).Text = "5"
            form.Controls.Find("chkHidden", True)(0).Focus()
            For Each a As String In actions
                Dim verb As String = a.Split(":"c)(0), arg As String = a.Split(":"c)(1)
                If verb = "check" Then
                    CType(form.Controls.Find(arg, True)(0), CheckBox).Checked = True
                Else
                    Dim xy As Double() = arg.Split(","c).Select(Function(v) Double.Parse(v, Globalization.CultureInfo.InvariantCulture)).ToArray()
                    app.Commands.Last().StandInMouse.Pick(verb, 1, xy(0), xy(1))
                End If
                Application.DoEvents()
            Next
            If during IsNot Nothing Then during(doc)
        Finally
            app.Commands.Last().Done = True
            tool.TerminateTool()
            IO.File.Delete(file)
        End Try
        Return doc
    End Function

    Private Shared Function Beads(doc As SEStandIn.DraftDocument, Optional inView As Boolean = False) As SEStandIn.Arc2d()
        Dim sheet As SolidEdgeDraft_VALRETIA.Sheet = If(inView, doc.ActiveSheet.DrawingViews.Item(1).Sheet, doc.ActiveSheet)
        Dim groups As SolidEdgeFrameworkSupport_VALRETIA.Groups = sheet.Groups
        Assert.Equal(1, groups.Count)
        Dim g As SEStandIn.Group = CType(groups.Item(1), SEStandIn.Group)
        Assert.Equal("Schweißung 5 mm", g.UserDefinedName)
        Assert.NotEqual(0, g.Arcs2d.Count)
        Return g.Arcs2d.Cast(Of SEStandIn.Arc2d)().ToArray()
    End Function

    Private Shared Function Chord(a As SEStandIn.Arc2d) As Double()
        Dim x1, y1, x2, y2 As Double
        a.GetStartPoint(x1, y1)
        a.GetEndPoint(x2, y2)
        Return {x1, y1, x2, y2}
    End Function

    <Fact>
    Public Sub LineSide1_BeadsAlongTheLineOnItsLeft()
        Dim doc = RunJob({"click:0.05,0", "move:0.05,0.005", "click:0.05,0.005"})
        Dim arcs = Beads(doc)
        ' N = round(L / s) = round(14.14) = 14 chords, s apart, centred on the line, from the line out to s.
        Assert.Equal(14, arcs.Length)
        Dim x0 As Double = (0.1 - 13 * S) / 2
        For i As Integer = 0 To arcs.Length - 1
            Dim c = Chord(arcs(i))
            Assert.Equal(x0 + i * S, c(0), 6) : Assert.Equal(0.0, c(1), 6)
            Assert.Equal(x0 + i * S, c(2), 6) : Assert.Equal(S, c(3), 6)
            Assert.Equal(0.6 * S, arcs(i).Radius, 6)
            Assert.True(arcs(i).SweepAngle < Math.PI)
        Next
        Dim styles = doc.LinearStyles
        Assert.Equal(0.000175, styles.Item("Schweißung").Width, 9)
        Assert.DoesNotContain(styles.Cast(Of SEStandIn.LinearStyle)(), Function(st) st.Name = "Schweißung verdeckt")
        Assert.Equal(1, doc.ActiveSheet.Lines2d.Count)
    End Sub

    <Theory>
    <InlineData(-0.005, 0.0, -1.0)>
    <InlineData(0.0, -0.5, 0.5)>
    Public Sub OtherSides_MirrorOrStraddleTheLine(moveY As Double, fromS As Double, toS As Double)
        Dim doc = RunJob({"click:0.05,0", "move:0.05," & moveY.ToString(Globalization.CultureInfo.InvariantCulture), "click:0.05,0.02"})
        For Each a In Beads(doc)
            Dim c = Chord(a)
            Assert.Equal(fromS * S, c(1), 6)
            Assert.Equal(toS * S, c(3), 6)
        Next
    End Sub

    <Theory>
    <InlineData("click:0.3,0.02", "move:0.3,0.03", 0.3, 0.0, 0.02, 17)>
    <InlineData("click:0.22121,0.22121", "move:0.2,0.2", 0.2, 0.2, 0.03, 7)>
    Public Sub CircleAndArc_CountAndChordsOnTheElement(pick As String, side As String, xc As Double, yc As Double, r As Double, count As Integer)
        ' Circle: floor(2 pi r / s) = floor(17.8); arc: round(r * sweep / s) = round(6.66).
        Dim arcs = Beads(RunJob({pick, side, side.Replace("move", "click")}))
        Assert.Equal(count, arcs.Length)
        For Each a In arcs
            Dim c = Chord(a)
            Assert.Equal(r, Math.Sqrt((c(0) - xc) ^ 2 + (c(1) - yc) ^ 2), 6)
        Next
    End Sub

    <Fact>
    Public Sub SectionMode_BeadsOnlyBetweenThePicks()
        Dim arcs = Beads(RunJob({"check:chkSectionMode", "click:0.05,0", "click:0.02,0", "click:0.06,0", "move:0.04,0.005", "click:0.04,0.005"}))
        Assert.Equal(6, arcs.Length)
        Assert.All(arcs, Sub(a) Assert.InRange(Chord(a)(0), 0.02, 0.06))
    End Sub

    <Fact>
    Public Sub HiddenOption_CreatesTheHiddenBeadStyle()
        Dim doc = RunJob({"check:chkHidden", "click:0.05,0", "move:0.05,0.005", "click:0.05,0.005"})
        Assert.Equal(0.00025, doc.LinearStyles.Item("Schweißung verdeckt").Width, 9)
    End Sub

    <Fact>
    Public Sub ElementInAView_BeadsLieOnTheElementOnTheViewsSheet()
        ' A pick inside a drawing view hands over a reference to the view's element; the view maps
        ' (0,0)-(0.1,0) to (0.5,0.3)-(0.55,0.3) on the sheet at scale 0.5. The beads go onto the
        ' view's own sheet, in view coordinates.
        For Each a In Beads(RunJob({"click:0.52,0.3", "move:0.52,0.305", "click:0.52,0.305"}), True)
            Dim c = Chord(a)
            Assert.InRange(c(0), 0.0, 0.1) : Assert.Equal(0.0, c(1), 6)
            Assert.Equal(S, c(3), 6)
        Next
    End Sub

    <Theory>
    <InlineData("0", "too small", 0.0)>
    <InlineData("30", "too large", 30.0)>
    <InlineData("5", "", 5.0)>
    Public Sub BeadSize_LimitsAndUnits(typed As String, message As String, mm As Double)
        RunJob({}, Sub(doc)
                       Dim shown As String = "", err As String = ""
                       Assert.Equal(mm, GardaZo.Weld2D.TestBeadSize(typed, shown, err), 6)
                       Assert.Contains(message, err)
                       If message = "" Then Assert.Equal("5 mm", shown)
                   End Sub)
    End Sub
End Class
