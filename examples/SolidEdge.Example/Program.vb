' Example of 005 (VALRETIA.SolidEdge) on the SE stand-in's documents in Data/: file properties by
' name and by ID and custom properties (bracket.par), the frame and title block of each sheet of
' frames.dft (DraftBoundary) and the extents and near-edge tests of SE_2dArea, attributes on a
' coordinate system and on the document, variables and dimensions (bracket.par), finding and
' creating coordinate systems and joining two parts at them (fixture.asm). The documents are
' changed in memory only; the changed part is saved to Output/bracket.par beside the program.

Module Program
    ''' <summary>
    ''' Module fields are initialised before Main runs, so the data folder beside the program is
    ''' known from the first line on.
    ''' </summary>
    Private DataDir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")

    Sub Main()
        ' Invariant culture keeps the decimal point a dot in every number printed without an
        ' explicit format provider.
        Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        ' One Application opens all three documents. part is shared by Properties, Attributes,
        ' Variables and CoordinateSystems, so each section sees the changes of the sections before
        ' it, and the saved file holds them all.
        Dim app As New SEStandIn.Application()
        Dim part As SEStandIn.PartDocument = app.Open(Path.Combine(DataDir, "bracket.par"))
        Properties(part)
        Drawing(app.Open(Path.Combine(DataDir, "frames.dft")))
        Attributes(part)
        Variables(part)
        CoordinateSystems(app, part)

        Dim outDir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Output")
        ' CreateDirectory does nothing if the folder already exists, so repeated runs reuse it.
        Directory.CreateDirectory(outDir)
        part.SaveAs(Path.Combine(outDir, "bracket.par"))
        Title("The changed part, saved as Output/bracket.par")
        ' The file is read back from disk, so the printout is what SaveAs wrote rather than the
        ' in-memory document.
        Console.Write(File.ReadAllText(Path.Combine(outDir, "bracket.par")))
    End Sub

    ''' <summary>
    ''' doc is typed Object, so it goes to SEProperties as it is, and CustomList reaches its
    ''' Properties by late binding.
    ''' </summary>
    Private Sub Properties(doc As Object)
        Title("SEProperties: standard properties by name and by ID (bracket.par)")
        Console.WriteLine("GetDocPropertyByName 'Titel' (German name, by its ID): {0}", SEProperties.GetDocPropertyByName(doc, "Titel"))
        Console.WriteLine("GetDocPropertyByName SummaryInformation/'Autor' (falls back to 'Author'): {0}", SEProperties.GetDocPropertyByName(doc, "SummaryInformation", "Autor"))
        Console.WriteLine("GetDocPropertyByName 'Colour' (not a standard name): '{0}'", SEProperties.GetDocPropertyByName(doc, "Colour"))
        For Each id In {SEProperties.eFileProperties.sePropsCompany, SEProperties.eFileProperties.sePropsMaterial, SEProperties.eFileProperties.sePropsDocumentNumber, SEProperties.eFileProperties.sePropsHardware}
            ' Declared with an initialiser inside the loop, so name is reset to "" on each pass
            ' and a name left from an earlier id is never printed for the next.
            Dim name As String = ""
            Dim value As String = SEProperties.GetDocPropertyByID(doc, id, name)
            Console.WriteLine("GetDocPropertyByID {0}: '{1}' = '{2}'", id, name, value)
        Next
        ' SetDocPropertyByName is evaluated before ByID in the argument list, so the value read by
        ' ID is the one just set.
        Console.WriteLine("SetDocPropertyByName 'Projektname' = 'Fixture 2': {0}; read by ID: {1}", SEProperties.SetDocPropertyByName(doc, "Projektname", "Fixture 2"), ByID(doc, SEProperties.eFileProperties.sePropsProjectName))
        ' The result of this call is discarded; the next line checks its effect by reading the
        ' property by name.
        SEProperties.SetDocPropertyByID(doc, SEProperties.eFileProperties.sePropsAuthor, "jan")
        Console.WriteLine("SetDocPropertyByID sePropsAuthor = 'jan'; read by name 'Author': {0}", SEProperties.GetDocPropertyByName(doc, "Author"))
        Console.WriteLine("SetDocPropertyByName 'Colour' = 'red' (unknown name): {0}", SEProperties.SetDocPropertyByName(doc, "Colour", "red"))

        Title("SEProperties: custom properties")
        Console.WriteLine("GetDocCustomProperty Finish: {0}; '!Finish': {1}", SEProperties.GetDocCustomProperty(doc, "Finish"), SEProperties.GetDocCustomProperty(doc, "!Finish"))
        Console.WriteLine("TestDocCustomPropertyExists Weight: {0}; Colour: {1}", SEProperties.TestDocCustomPropertyExists(doc, "Weight"), SEProperties.TestDocCustomPropertyExists(doc, "Colour"))
        Console.WriteLine("SetDocCustomProperty Weight = 1.4 (double, same type): {0}", SEProperties.SetDocCustomProperty(doc, "Weight", 1.4))
        Console.WriteLine("SetDocCustomProperty Coating = 'zinc' (new): {0}", SEProperties.SetDocCustomProperty(doc, "Coating", "zinc"))
        Console.WriteLine("SetDocCustomProperty Batch = 7 (new integer): {0}", SEProperties.SetDocCustomProperty(doc, "Batch", 7))
        Console.WriteLine("SetDocCustomProperty Batch = 'B7' (string replaces integer): {0}", SEProperties.SetDocCustomProperty(doc, "Batch", "B7"))
        Console.WriteLine("SetDocCustomProperty '!Finish' (delete): {0}", SEProperties.SetDocCustomProperty(doc, "!Finish", ""))
        ' Its result is not printed; the effect shows in the CustomList below.
        SEProperties.DeleteDocCustomProperty(doc, "Coating")
        Console.WriteLine("DeleteDocCustomProperty Coating")
        CustomList(doc)
    End Sub

    ''' <summary>
    ''' Wraps GetDocPropertyByID for callers that need only the value and would otherwise have to
    ''' declare a variable for the name.
    ''' </summary>
    Private Function ByID(doc As Object, id As SEProperties.eFileProperties) As String
        Dim name As String = ""
        Return SEProperties.GetDocPropertyByID(doc, id, name)
    End Function

    Private Sub CustomList(doc As Object)
        ' Late-bound: doc is Object, so Properties and Item are resolved at run time and the
        ' result is converted to FW.Properties.
        Dim props As FW.Properties = doc.Properties.Item("Custom")
        Dim items As New List(Of String)
        For Each p As FW.Property In props
            ' Lists every custom property with its value and type, so the additions, type changes
            ' and deletions made above all show in one line.
            items.Add(String.Format("{0}={1} (type {2})", p.Name, p.Value, p.Type))
        Next
        Console.WriteLine("custom properties: {0}", String.Join(", ", items))
    End Sub

    Private Sub Drawing(draft As FD.DraftDocument)
        ' Both dictionaries are keyed by sheet name and filled only for sheets where GetFrame
        ' succeeds. The near-edge tests below read the Sheet1 entries and fail with
        ' KeyNotFoundException if Sheet1 had no frame.
        Dim frames As New Dictionary(Of String, SE_2dArea)
        Dim titles As New Dictionary(Of String, SE_2dArea)
        For Each name In {"Sheet1", "Sheet2", "Sheet3", "Sheet4"}
            Dim sheet As FD.Sheet = draft.Sheets.Item(name)
            ' If evaluates only the chosen branch, so Background is read only when it is visible.
            ' Its Name is fetched late-bound through the Object cast.
            Title("DraftBoundary on " & name & " (" & F(sheet.SheetSetup.SheetWidth) & " x " & F(sheet.SheetSetup.SheetHeight) & ", background " & If(sheet.BackgroundVisible, CType(sheet.Background, Object).Name, "none") & ")")
            Dim frame As SE_2dArea = Nothing
            ' frame starts as Nothing and is filled by GetFrame; Area and Indexes print "Nothing"
            ' and "" when it stays unset.
            Dim found As Boolean = DraftBoundary.GetFrame(sheet, frame)
            Console.WriteLine("GetFrame: {0}, {1} {2}", found, Area(frame), Indexes(frame))
            ' A sheet without a frame gets no title search and no dictionary entries.
            If Not found Then Continue For
            Dim titleRect As SE_2dArea = Nothing
            Dim hasTitle As Boolean = DraftBoundary.GetTitleArea(sheet, frame, 0.001, 0.0005, titleRect)
            Console.WriteLine("GetTitleArea (clearance 0.001, overlap 0.0005): {0}, {1} {2}", hasTitle, Area(titleRect), Indexes(titleRect))
            frames(name) = frame
            titles(name) = titleRect
        Next

        Title("SE_2dArea: extents of the drawing on Sheet1")
        Dim sheet1 As FD.Sheet = draft.Sheets.Item("Sheet1")
        ' One area grows with each Add call. Printing after each step shows how the lines, then
        ' the arcs, then the circles extend it.
        Dim drawing As New SE_2dArea()
        drawing.AddSELines2D(sheet1.Lines2d)
        Console.WriteLine("AddSELines2D (3 lines): {0}", Area(drawing))
        drawing.AddSEArcs2D(sheet1.Arcs2d)
        Console.WriteLine("+ AddSEArcs2D (half circle r 0.05 over the lines): {0}", Area(drawing))
        drawing.AddSECircles2D(sheet1.Circles2d)
        Console.WriteLine("+ AddSECircles2D (hole r 0.01): {0}", Area(drawing))
        ' Each of these areas is built from a single sheet object; both are later tested against
        ' the title block.
        Dim note As New SE_2dArea(sheet1.TextBoxes.Item(1))
        Dim mark As New SE_2dArea(sheet1.Balloons.Item(1))
        Console.WriteLine("text box 'Scale 1:1': {0}; balloon '1': {1}", Area(note), Area(mark))
        Dim frame3 As FD.Sheet = draft.Sheets.Item("Frame3")
        ' The extents of a block occurrence are printed next to those of the first line inside its
        ' block view.
        Console.WriteLine("block occurrence TitleBlock: {0}; its first line: {1}", Area(New SE_2dArea(frame3.BlockOccurrences.Item(3))), Area(New SE_2dArea(frame3.BlockOccurrences.Item(3).BlockView.Lines2d.Item(1))))

        Title("SE_2dArea: near-edge tests")
        Dim frame1 As SE_2dArea = frames("Sheet1"), title1 As SE_2dArea = titles("Sheet1")
        Near("frame (inside mode) / title block", frame1, title1)
        ' A separate SE_2dArea is built from title1 for the outside-mode tests rather than reusing
        ' title1.
        Dim outside As New SE_2dArea(title1)
        Near("title block (outside mode) / text box 'Scale 1:1'", outside, note)
        Near("title block (outside mode) / balloon '1'", outside, mark)
        Near("title block (outside mode) / drawing", outside, drawing)
    End Sub

    ''' <summary>
    ''' Both tests run whatever the first returns. IsVerticalNear fills dx and v, IsHorizontalNear
    ''' fills dy and h, and all four are printed with both results.
    ''' </summary>
    Private Sub Near(what As String, a As SE_2dArea, b As SE_2dArea)
        Dim dx, dy As Double
        Dim v As SE_2dArea.VerticalNear
        Dim h As SE_2dArea.HorizontalNear
        Dim rv As Boolean = a.IsVerticalNear(b, dx, v)
        Dim rh As Boolean = a.IsHorizontalNear(b, dy, h)
        Console.WriteLine("{0}: IsVerticalNear {1} {2} dx {3}; IsHorizontalNear {4} {5} dy {6}", what, rv, v, F(dx), rh, h, F(dy))
    End Sub

    Private Sub Attributes(part As SEStandIn.PartDocument)
        Title("SEAttributes: set VALRETIA on the coordinate system Mount and on the document")
        ' The same attribute calls are applied to a coordinate system found by name and, further
        ' down, to the document itself.
        Dim mount As Object = SECoordinateSystems.GetPartCoordSystemByName(part, "Mount")
        Dim attrs As New SEAttributes() With {.AttributeListName = "VALRETIA"}
        ' attrs(mount) goes through SEAttributes' default property and is printed as the attribute
        ' count.
        Console.WriteLine("count {0}; names {1}", attrs(mount), Names(attrs.AttributeNames(mount)))
        ' Set to -1 before the call, so a t the call leaves alone shows as -1.
        Dim t As Integer = -1
        Console.WriteLine("IsAttributePresent Torque: {0} (type {1}); GetDoubleValue Torque: {2}; GetAttributeByName Supplier: {3}", attrs.IsAttributePresent(mount, "Torque", t), t, attrs.GetDoubleValue(mount, "Torque"), attrs.GetAttributeByName(mount, "Supplier"))
        ' 30.0 and later 7.0 are Double literals, the kind of value GetDoubleValue reads back.
        attrs.SetAttributeByName(mount, "Torque", 30.0)
        attrs.SetAttributeByName(mount, "Inspector", "mia")
        attrs.DeleteAttributeByName(mount, "Supplier")
        Console.WriteLine("after Torque = 30, Inspector = 'mia', delete Supplier: count {0}; names {1}; Torque {2}; Inspector {3}", attrs(mount), Names(attrs.AttributeNames(mount)), attrs.GetDoubleValue(mount, "Torque"), attrs.GetAttributeByName(mount, "Inspector"))
        Console.WriteLine("document: set present {0}; AttributeNames {1}", part.IsAttributeSetPresent("VALRETIA"), Names(attrs.AttributeNames(part)))
        attrs.SetAttributeByName(part, "Batch", 7.0)
        Console.WriteLine("document after Batch = 7 (creates the set): present {0}; count {1}; GetDoubleValue Batch {2}", part.IsAttributeSetPresent("VALRETIA"), attrs(part), attrs.GetDoubleValue(part, "Batch"))
        ' Removes the set from the document only; the next line prints the coordinate system's own
        ' count for comparison.
        attrs.DeleteAttributeSetByName(part, "VALRETIA")
        Console.WriteLine("document after DeleteAttributeSetByName: present {0}; coordinate system Mount still has {1}", part.IsAttributeSetPresent("VALRETIA"), attrs(mount))
    End Sub

    Private Function Names(list As ArrayList) As String
        ' A missing list prints "(none)" instead of being passed to String.Join.
        If list Is Nothing Then Return "(none)"
        Return String.Join(", ", list.ToArray())
    End Function

    Private Sub Variables(part As SEStandIn.PartDocument)
        Title("SEVariables (bracket.par: variables Thickness, HoleDepth; dimension D23)")
        ' "thickness" and "d23" are written in a different case from Thickness and D23 in the
        ' title, so these calls test the lookup's case handling.
        Console.WriteLine("bTestVariableExists thickness: {0}; d23: {1}; '*' (several match): {2}; Width: {3}", SEVariables.bTestVariableExists(part, "thickness"), SEVariables.bTestVariableExists(part, "d23"), SEVariables.bTestVariableExists(part, "*"), SEVariables.bTestVariableExists(part, "Width"))
        For Each name In {"Thickness", "D23", "Width"}
            ' Reset to -1 on each pass, so a value the call does not set shows as -1.
            Dim v As Double = -1
            Dim kind As Integer = SEVariables.TestVariableTypeAndReturnValue(part, name, v)
            Console.WriteLine("TestVariableTypeAndReturnValue {0}: {1} (2 dimension, 1 variable, 0 none), value {2}", name, kind, F(v))
        Next
        SEVariables.SetVariableValue(part, "HoleDepth", 0.012)
        ' No initialiser: depth starts at 0 until the call fills it.
        Dim depth As Double
        SEVariables.TestVariableTypeAndReturnValue(part, "HoleDepth", depth)
        Console.WriteLine("SetVariableValue HoleDepth = 0.012: now {0}", F(depth))
        Dim width As FW.Variable = SEVariables.CreateVariable(part, "Width", 1, "BracketWidth", "outer width", True)
        Console.WriteLine("CreateVariable Width exposed as BracketWidth: {0} (comment '{1}', expose {2}); custom BracketWidth = {3}", width.Name, width.GetComment(), width.Expose, SEProperties.GetDocCustomProperty(part, "BracketWidth"))
        Console.WriteLine("custom PlateThickness before exposing Thickness under that name: '{0}'", SEProperties.GetDocCustomProperty(part, "PlateThickness"))
        SEVariables.CreateVariable(part, "Thickness", 1, "PlateThickness", "plate thickness", False)
        Console.WriteLine("CreateVariable Thickness exposed as PlateThickness (replaces the custom property): '{0}'", SEProperties.GetDocCustomProperty(part, "PlateThickness"))
        Console.WriteLine("CreateVariable D23 (a dimension) exposed as HoleSpacing: returns {0}; custom HoleSpacing = {1}", If(SEVariables.CreateVariable(part, "D23", 1, "HoleSpacing", "", True) Is Nothing, "Nothing", "a variable"), SEProperties.GetDocCustomProperty(part, "HoleSpacing"))
        Console.WriteLine("CreateVariable Depth2 with DoCreate False: {0}", If(SEVariables.CreateVariable(part, "Depth2", 1, "", "", False) Is Nothing, "Nothing", "a variable"))
        SEVariables.DeleteVariable(part, "HoleDepth")
        SEVariables.DeleteVariable(part, "D23")
        SEVariables.CreateVariable(part, "!Width", 1, "", "", False)
        Console.WriteLine("after DeleteVariable HoleDepth, DeleteVariable D23 (a dimension: kept), CreateVariable '!Width':")
        ' Query("*") fetches every variable; the loop runs from 1 to Count and reads each item
        ' through late binding on Object.
        Dim all As FW.VariableList = part.Variables.Query("*")
        For i As Integer = 1 To all.Count
            Dim v As Object = all.Item(i)
            ' Items whose Type is igDimension are shown as dimensions; all others are shown as
            ' variables.
            Console.WriteLine("  {0} = {1} ({2}, expose {3} '{4}')", v.Name, F(v.Value), If(v.Type = FW.ObjectType.igDimension, "dimension", "variable"), v.Expose, v.ExposeName)
        Next
        CustomList(part)
    End Sub

    Private Sub CoordinateSystems(app As SEStandIn.Application, part As SEStandIn.PartDocument)
        Title("SECoordinateSystems: find by name")
        ' Looked up as "mount" in lower case, while the occurrence lookups below use "Mount".
        Dim cs As FP.CoordinateSystem = SECoordinateSystems.GetPartCoordSystemByName(part, "mount")
        Console.WriteLine("GetPartCoordSystemByName 'mount': {0}; 'Nose': {1}", Describe(cs), If(SECoordinateSystems.GetPartCoordSystemByName(part, "Nose") Is Nothing, "Nothing", "found"))
        Dim asm As SEStandIn.AssemblyDocument = app.Open(Path.Combine(DataDir, "fixture.asm"))
        ' The first two occurrences of the assembly, each searched for its own Mount coordinate
        ' system.
        Dim occ1 As FA.Occurrence = asm.Occurrences.Item(1), occ2 As FA.Occurrence = asm.Occurrences.Item(2)
        Dim cs1 As FP.CoordinateSystem = SECoordinateSystems.GetPartOccCoordSystemByName(occ1, "Mount")
        Dim cs2 As FP.CoordinateSystem = SECoordinateSystems.GetPartOccCoordSystemByName(occ2, "Mount")
        Console.WriteLine("GetPartOccCoordSystemByName {0} 'Mount': {1}", occ1.Name, Describe(cs1))
        Console.WriteLine("GetPartOccCoordSystemByName {0} 'Mount': {1}", occ2.Name, Describe(cs2))

        Title("SECoordinateSystems: CreateCoordSystemAtCircle on the bore's top edge")
        Dim edge As FG.Edge = part.Models.Item(1).Body.Edges(1).Item("BoreTop")
        ' The modelling mode is set before the call and printed after it. Because the call is
        ' evaluated first in the argument list, the printed mode shows whether
        ' CreateCoordSystemAtCircle changed it.
        part.ModelingMode = FP.ModelingModeConstants.seModelingModeSynchronous
        Dim doc As FP.PartDocument = part
        Console.WriteLine("CreateCoordSystemAtCircle: {0}; modelling mode now {1}", SECoordinateSystems.CreateCoordSystemAtCircle(doc, edge), part.ModelingMode)
        ' Takes the item at index Count, the last one, as the coordinate system just created.
        Dim made As FP.CoordinateSystem = part.CoordinateSystems.Item(part.CoordinateSystems.Count)
        Console.WriteLine("new: {0}", Describe(made))

        Title("SECoordinateSystems: JoinCoordSystems (fixture.asm, Mount to Mount)")
        SECoordinateSystems.JoinCoordSystems(asm, occ1, cs1, occ2, cs2)
        Relations(asm)
        Title("SECoordinateSystems: JoinCoordSystemsByXAxisAndAngle 90 degrees")
        ' Removes the relations of the first join, so the second listing shows only those that
        ' JoinCoordSystemsByXAxisAndAngle adds.
        CType(asm.Relations3d, SEStandIn.Relations3d).Items.Clear()
        SECoordinateSystems.JoinCoordSystemsByXAxisAndAngle(asm, occ1, cs1, occ2, cs2, 90)
        Relations(asm)
        Console.WriteLine("occurrences activated: {0}, {1}", occ1.Activate, occ2.Activate)
    End Sub

    Private Sub Relations(asm As SEStandIn.AssemblyDocument)
        ' Only planar and angular relations get extra details; any other kind prints just its two
        ' references.
        For Each r In CType(asm.Relations3d, SEStandIn.Relations3d).Items
            Dim text As String = String.Format("  {0}: {1} - {2}", r.Kind, Ref(r.Reference1), Ref(r.Reference2))
            If r.Kind = "planar" Then text &= String.Format(" at {0} / {1}, aligned {2}", P3(r.Extra1), P3(r.Extra2), r.NormalsAligned)
            If r.Kind = "angular" Then text &= String.Format(", measured about {0} / {1}, angle {2} rad", Ref(r.Extra1), Ref(r.Extra2), F(r.Angle))
            Console.WriteLine(text)
        Next
    End Sub

    Private Function Ref(o As Object) As String
        ' Converts the Object; anything that is not an OccurrenceReference throws
        ' InvalidCastException.
        Dim r As SEStandIn.OccurrenceReference = o
        Return r.Occurrence.Name & " " & r.Object.ToString()
    End Function

    Private Function P3(o As Object) As String
        ' Reads the first three elements of the array, converting each to Double for F; a shorter
        ' array throws IndexOutOfRangeException.
        Dim a As Array = o
        Return "(" & F(a.GetValue(0)) & ", " & F(a.GetValue(1)) & ", " & F(a.GetValue(2)) & ")"
    End Function

    Private Function Describe(cs As FP.CoordinateSystem) As String
        ' A coordinate system that was not found prints "Nothing".
        If cs Is Nothing Then Return "Nothing"
        Dim c As SEStandIn.CoordinateSystem = cs
        Return String.Format("{0} origin {1} x {2} y {3} z {4}", c.Name, P3(c.Origin), P3(c.XAxis), P3(c.YAxis), P3(c.ZAxis))
    End Function

    Private Function Area(a As SE_2dArea) As String
        If a Is Nothing Then Return "Nothing"
        ' At most five decimals with trailing zeros dropped, so small sheet values such as 0.0005
        ' stay visible.
        Return a.ToStringFormat("0.#####")
    End Function

    Private Function Indexes(a As SE_2dArea) As String
        If a Is Nothing Then Return ""
        ' A Nothing area prints an empty string; otherwise both indexes are printed as they are.
        Return String.Format("(group index {0}, block index {1})", a.GroupIndex, a.BlockOccIndex)
    End Function

    Private Function F(x As Double) As String
        ' Same format as Area, with the culture given explicitly: 0.012 prints "0.012" and 1.0
        ' prints "1".
        Return x.ToString("0.#####", CultureInfo.InvariantCulture)
    End Function

    Private Sub Title(text As String)
        Console.WriteLine()
        Console.WriteLine("== " & text)
    End Sub
End Module
