''' <summary>
''' The General Tolerances job through the tool's own path: the tool is initialised with the SE
''' stand-in, its command shows the form, a class is chosen and dimensions are picked.
''' </summary>
Public Class GenTolTests
    ''' <summary>
    ''' The draft starts with one empty sheet; RunJob appends one dimension record for each triple
    ''' it is given.
    ''' </summary>
    Private Const Draft As String = "draft" & vbLf & "sheet name=Sheet1" & vbLf

    Private Shared Function Dimension(name As String, type As String, value As Double, y As Double) As String
        Return String.Format(Globalization.CultureInfo.InvariantCulture,
            "dimension name={0} type={1} value={2} x1=0 y1={3} x2=0.05 y2={3}" & vbLf, name, type, value, y)
    End Function

    ''' <summary>Runs the command on a draft, chooses the class's radio button and picks each dimension.</summary>
    Private Shared Function RunJob(classButton As String, ParamArray dims As String()) As SEStandIn.DraftDocument
        Dim file As String = Path.GetTempFileName()
        Dim text As String = Draft
        ' The dims arguments come in triples of name, type and value, so their count must be a
        ' multiple of three. The n-th triple is placed at y = 0.01 * n, so the first is at 0.01
        ' and the second at 0.02, the heights the pick loop below clicks at.
        For i As Integer = 0 To dims.Length - 1 Step 3
            text &= Dimension(dims(i), dims(i + 1), Double.Parse(dims(i + 2), Globalization.CultureInfo.InvariantCulture), 0.01 * (i \ 3 + 1))
        Next
        IO.File.WriteAllText(file, text)
        Dim app As New SEStandIn.Application()
        Dim doc As SEStandIn.DraftDocument = CType(app.Open(file), SEStandIn.DraftDocument)
        Dim tool As New GarvoTia.VALRETIATool()
        Dim appObj As Object = app
        Assert.True(tool.InitializeToolEx("en-US", appObj, ""))
        tool.StartCommand(0, CObj(doc))
        Application.DoEvents()
        Dim form As Form = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.GetType().Name = "frmMain")
        ' The chosen radio button sets the tolerance class before any dimension is picked.
        CType(form.Controls.Find(classButton, True)(0), RadioButton).Checked = True
        For i As Integer = 0 To dims.Length \ 3 - 1
            ' Each pick is at x 0.025, the middle of the span from 0 to 0.05, at the height of the
            ' matching dimension.
            app.Commands.Last().StandInMouse.Pick("down", 1, 0.025, 0.01 * (i + 1))
        Next
        app.Commands.Last().Done = True
        tool.TerminateTool()
        IO.File.Delete(file)
        Return doc
    End Function

    Private Shared Function Dim1(doc As SEStandIn.DraftDocument, name As String) As SEStandIn.Dimension
        Return CType(doc.ActiveSheet.Dimensions.Item(name), SEStandIn.Dimension)
    End Function

    <Fact>
    Public Sub MiddleClassGivesTheTableTolerance()
        Dim doc = RunJob("RadioButton2", "D25", "igLinearDimension", "0.025", "D150", "igLinearDimension", "0.15")
        ' Tolerances are compared as the strings the tool writes, with a comma as decimal
        ' separator. In the class of RadioButton2, 25 gives 0,2 and 150 gives 0,5, and the
        ' class-and-tolerance display is set.
        Assert.Equal("0,2", Dim1(doc, "D25").PrimaryUpperTolerance)
        Assert.Equal("0,5", Dim1(doc, "D150").PrimaryUpperTolerance)
        Assert.Equal(SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igClassAndToleranceDisplay, Dim1(doc, "D150").DisplayType)
    End Sub

    <Fact>
    Public Sub RangeBoundariesAndUntouchedDimensions()
        ' At30 and Above30 lie on either side of a range boundary at 30. Tiny, Huge, NoFine and
        ' the angular dimension are expected to stay as they were.
        Dim doc = RunJob("RadioButton1",
                         "At30", "igLinearDimension", "0.030", "Above30", "igLinearDimension", "0.0301",
                         "Tiny", "igLinearDimension", "0.0004", "Huge", "igLinearDimension", "4.5",
                         "NoFine", "igLinearDimension", "3.0", "Angle", "igAngularDimension", "0.025")
        Assert.Equal("0,1", Dim1(doc, "At30").PrimaryUpperTolerance)
        Assert.Equal("0,15", Dim1(doc, "Above30").PrimaryUpperTolerance)
        For Each untouched In {"Tiny", "Huge", "NoFine", "Angle"}
            Assert.Equal("0", Dim1(doc, untouched).PrimaryUpperTolerance)
            Assert.Equal(SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimNominalDisplay, Dim1(doc, untouched).DisplayType)
        Next
    End Sub
End Class
