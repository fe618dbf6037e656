''' <summary>
''' The Dimension Editor on the SE stand-in: the job through the tool's own path (command, window,
''' function button, pick), then the rules of DimEdFunctions.SetDim that the functions rest on.
''' </summary>
Public Class DimEdTests
    ''' <summary>
    ''' Dim30 runs left to right and Back60 right to left at the same height. Tol25 has empty
    ''' tolerance strings, and Unit25 starts in unit-tolerance display with 0.1 either way. Each
    ''' test picks or names one of these.
    ''' </summary>
    Private Const Draft As String = "draft" & vbLf & "sheet name=Sheet1" & vbLf &
        "dimension name=Dim30 type=igLinearDimension value=0.03 x1=0.02 y1=0.06 x2=0.05 y2=0.06" & vbLf &
        "dimension name=Back60 type=igLinearDimension value=0.06 x1=0.14 y1=0.06 x2=0.08 y2=0.06" & vbLf &
        "dimension name=Angle90 type=igAngularDimension value=1.5707963267948966 x1=0.16 y1=0.05 x2=0.18 y2=0.07" & vbLf &
        "dimension name=Tol25 type=igLinearDimension value=0.025 x1=0.02 y1=0.18 x2=0.045 y2=0.18 upper="""" lower=""""" & vbLf &
        "dimension name=Unit25 type=igLinearDimension value=0.025 x1=0.02 y1=0.24 x2=0.045 y2=0.24 display=igDimUnitToleranceDisplay upper=0.1 lower=0.1" & vbLf

    ''' <summary>Opens the draft in a new stand-in application and initialises the tool with it.</summary>
    Private Shared Function Open(ByRef tool As RalvoVan.VALRETIATool) As SEStandIn.DraftDocument
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllText(file, Draft)
        Dim app As New SEStandIn.Application()
        Dim doc As SEStandIn.DraftDocument = CType(app.Open(file), SEStandIn.DraftDocument)
        IO.File.Delete(file)
        tool = New RalvoVan.VALRETIATool()
        Dim appObj As Object = app
        ' Every test goes through Open, so the tool is initialised before its command starts or
        ' SetDim is called.
        Assert.True(tool.InitializeToolEx("en-US", appObj, ""))
        Return doc
    End Function

    Private Shared Function Dim1(doc As SEStandIn.DraftDocument, name As String) As SEStandIn.Dimension
        Return CType(doc.ActiveSheet.Dimensions.Item(name), SEStandIn.Dimension)
    End Function

    ''' <summary>Starts the command, chooses a function on its window and picks at each point.</summary>
    Private Shared Sub RunJob(doc As SEStandIn.DraftDocument, tool As RalvoVan.VALRETIATool, group As String, button As String, count As String, ParamArray picks As Double())
        tool.StartCommand(0, CObj(doc))
        Application.DoEvents()
        ' Single requires exactly one main window of the tool to be open after StartCommand.
        Dim form As Form = Application.OpenForms.OfType(Of RalvoVan.frmMainGroups)().Single()
        ' The group is chosen through its header check box (hdr plus the group name). The sum box
        ' is always checked, and the typed count goes into txtDimCount. All of this happens before
        ' the function button is clicked.
        CType(form.Controls.Find("hdr" & group, True)(0), CheckBox).Checked = True
        CType(form.Controls.Find("chkShowSum", True)(0), CheckBox).Checked = True
        form.Controls.Find("txtDimCount", True)(0).Text = count
        CType(form.Controls.Find(button, True)(0), Button).PerformClick()
        Dim command = CType(doc.Application, SEStandIn.Application).Commands.Last()
        For i As Integer = 0 To picks.Length - 1 Step 2
            command.StandInMouse.Pick("click", 1, picks(i), picks(i + 1))
        Next
        command.Done = True
        tool.TerminateTool()
        ' After Done and TerminateTool, no main window may remain open.
        Assert.Empty(Application.OpenForms.OfType(Of RalvoVan.frmMainGroups)())
    End Sub

    <Fact>
    Public Sub RepeatCountChosenOnTheWindowIsWrittenOnThePickedDimension()
        Dim tool As RalvoVan.VALRETIATool = Nothing
        Dim doc = Open(tool)
        ' The click at (0.035, 0.06) hits Dim30, whose span runs from x 0.02 to 0.05 at y 0.06.
        RunJob(doc, tool, "NGSpecial", "btn1202", "3", 0.035, 0.06)
        ' With count 3 and the sum checked, the 30 of Dim30 reads as 3 x 10 ( = 30 ): the prefix
        ' carries the count and one part, and the suffix closes the bracket.
        Assert.Equal("3 x 10 ( =", Dim1(doc, "Dim30").PrefixString)
        Assert.Equal(")", Dim1(doc, "Dim30").SuffixString)
    End Sub

    <Fact>
    Public Sub PickOnAnEmptySpotChangesNothing()
        Dim tool As RalvoVan.VALRETIATool = Nothing
        Dim doc = Open(tool)
        Dim before As String = doc.ToText()
        ' The point (0.3, 0.3) is away from all five dimensions, so the text dump of the document
        ' must not change.
        RunJob(doc, tool, "NGReset", "btn1303", "3", 0.3, 0.3)
        Assert.Equal(before, doc.ToText())
    End Sub

    <Fact>
    Public Sub TypedCountOfMinusOneIsRefusedAndChangesNothing()
        Dim tool As RalvoVan.VALRETIATool = Nothing
        Dim doc = Open(tool)
        Dim before As String = doc.ToText()
        RunJob(doc, tool, "NGSpecial", "btn1202", "-1", 0.035, 0.06)
        Assert.Equal(before, doc.ToText())
        Assert.Equal("The count must be a whole number of 1 or more", CType(doc.Application, SEStandIn.Application).StatusBar)
    End Sub

    <Fact>
    Public Sub ToleranceOnAUnitToleranceDisplayFromMaintenancePack2On()
        For Each version In {"219.00.03.105", Nothing}
            Environment.SetEnvironmentVariable("SE_STANDIN_VERSION", version)
            Dim tool As RalvoVan.VALRETIATool = Nothing
            Dim doc = Open(tool)
            RunJob(doc, tool, "NGDimType", "btn1401", "3", 0.03, 0.24)
            Assert.Equal(If(version Is Nothing, DimDispTypeConstants.igDimUnitToleranceDisplay, DimDispTypeConstants.igDimToleranceDisplay), Dim1(doc, "Unit25").DisplayType)
        Next
    End Sub

    <Fact>
    Public Sub ArrowOnOneSideKeepsTheTerminatorOnTheLeftOfEitherDirection()
        Dim tool As RalvoVan.VALRETIATool = Nothing
        Dim doc = Open(tool)
        ' The variable v takes every terminator output the assertion does not need.
        Dim type As DimTermTypeConstants, outside As Boolean, x, y, z, v As Double
        For Each d In {Dim1(doc, "Dim30"), Dim1(doc, "Back60")}
            ' Dim30 and Back60 point in opposite directions, yet their single terminator must sit
            ' at the smaller x of the two ends. To achieve this, the style's terminator display is
            ' set to Right for Dim30 and to Left for Back60.
            Assert.True(RalvoVan.DimEdFunctions.SetDim(RalvoVan.DimEdFunctions.DimFunctions.LineArrowLeft, 0, d))
            Dim shown = d.GetDisplayData()
            Assert.Equal(1, shown.GetTerminatorCount())
            shown.GetTerminatorAtIndex(0, type, outside, x, y, z, v, v, v, v, v, v, v)
            Assert.Equal(Math.Min(d.X1, d.X2), x)
        Next
        Assert.Equal(DimTermDisplayTypeConstants.igTermDisp_Right, Dim1(doc, "Dim30").Style.TerminatorDisplay)
        Assert.Equal(DimTermDisplayTypeConstants.igTermDisp_Left, Dim1(doc, "Back60").Style.TerminatorDisplay)
        tool.TerminateTool()
    End Sub

    <Fact>
    Public Sub RepeatCountWithoutSumAndOnTheFullCircle()
        Dim tool As RalvoVan.VALRETIATool = Nothing
        Dim doc = Open(tool)
        ' DoSum and GenerateCountStrings are shared settings read by SetDim. Without the sum,
        ' count 3 writes only "3 x" and an empty suffix.
        RalvoVan.DimEdFunctions.DoSum = False
        RalvoVan.DimEdFunctions.GenerateCountStrings(3, False)
        Assert.True(RalvoVan.DimEdFunctions.SetDim(RalvoVan.DimEdFunctions.DimFunctions.MultiplyXn, 0, Dim1(doc, "Dim30")))
        Assert.Equal("3 x", Dim1(doc, "Dim30").PrefixString)
        Assert.Equal("", Dim1(doc, "Dim30").SuffixString)
        RalvoVan.DimEdFunctions.DoSum = True
        RalvoVan.DimEdFunctions.GenerateCountStrings(4, True)
        ' With the sum and count 4, the full-circle function refuses the linear Back60. The
        ' angular Angle90 gets 4 x 90° ( = 360° ) in repeat-count display.
        Assert.False(RalvoVan.DimEdFunctions.SetDim(RalvoVan.DimEdFunctions.DimFunctions.MultiplyXnFullCircle, 0, Dim1(doc, "Back60")))
        Assert.True(RalvoVan.DimEdFunctions.SetDim(RalvoVan.DimEdFunctions.DimFunctions.MultiplyXnFullCircle, 0, Dim1(doc, "Angle90")))
        Assert.Equal("4 x 90°", Dim1(doc, "Angle90").PrefixString)
        Assert.Equal("( = 360° )", Dim1(doc, "Angle90").SuffixString)
        Assert.Equal(DimDispTypeConstants.igDimRepeatCountDisplay, Dim1(doc, "Angle90").DisplayType)
        tool.TerminateTool()
    End Sub

    <Fact>
    Public Sub ResetsClearTheirPartOnly()
        Dim tool As RalvoVan.VALRETIATool = Nothing
        Dim doc = Open(tool)
        Dim d = Dim1(doc, "Dim30")
        ' Dim30 is given a prefix, a suffix, an inspection flag, a tolerance, a point terminator
        ' and a terminator position, so each reset can be checked against what it leaves behind.
        d.PrefixString = "~" : d.SuffixString = "max" : d.Inspection = True : d.PrimaryUpperTolerance = "0.1"
        d.Style.TerminatorType = DimTermTypeConstants.igTermPoint : d.TerminatorPosition = True
        Assert.True(RalvoVan.DimEdFunctions.SetDim(RalvoVan.DimEdFunctions.DimFunctions.ResetPrefix, 0, d))
        Assert.Equal("", d.PrefixString)
        Assert.Equal("max", d.SuffixString)
        ' ResetPrefix cleared only the prefix. ResetAll then returns the suffix, inspection,
        ' tolerance, terminator type and position to their plain values.
        Assert.True(RalvoVan.DimEdFunctions.SetDim(RalvoVan.DimEdFunctions.DimFunctions.ResetAll, 0, d))
        Assert.Equal("", d.SuffixString)
        Assert.False(d.Inspection)
        Assert.Equal("", d.PrimaryUpperTolerance)
        Assert.Equal(DimTermTypeConstants.igTermArrow, d.Style.TerminatorType)
        Assert.False(d.TerminatorPosition)
        tool.TerminateTool()
    End Sub

    <Fact>
    Public Sub FunctionsThatDoNotFitTheDimensionChangeNothing()
        Dim tool As RalvoVan.VALRETIATool = Nothing
        Dim doc = Open(tool)
        ' A prefix function on an angular dimension, and the value-tolerance function on Tol25
        ' with its empty tolerances, both return False and leave the dimension as it was.
        Assert.False(RalvoVan.DimEdFunctions.SetDim(RalvoVan.DimEdFunctions.DimFunctions.PrefixWidthFlats, 0, Dim1(doc, "Angle90")))
        Assert.Equal("", Dim1(doc, "Angle90").PrefixString)
        Assert.False(RalvoVan.DimEdFunctions.SetDim(RalvoVan.DimEdFunctions.DimFunctions.DimValueTolerance, 0, Dim1(doc, "Tol25")))
        Assert.Equal(DimDispTypeConstants.igDimNominalDisplay, Dim1(doc, "Tol25").DisplayType)
        tool.TerminateTool()
    End Sub
End Class
