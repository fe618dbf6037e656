''' <summary>
''' Export ERP on the SE stand-in: the export of the example assembly (three parts, one used twice,
''' and a sub-assembly) through the tool and through TransferHandler, SEModelParser and
''' OutputFormatter, then the rules the file lines rest on.
''' </summary>
Public Class ExpERPTests
    Implements IDisposable
    Private Shared ReadOnly DataDir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")
    Private ReadOnly _Target As String = Path.Combine(Path.GetTempPath(), "experp-tests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _App As New SEStandIn.Application()

    ''' <summary>
    ''' Each unique model gives one node line after the header. P-100 appears once here even though
    ''' it is used in both A-100 and A-110.
    ''' </summary>
    Private Shared ReadOnly NodeLines As String() = {
        "ID|Rev|Title|Material|MatCode|Thickness|Gauge|Hardware|Created|File",
        "A-100|C|Machine|||||False||machine.asm",
        "S-200|B|Cover plate|Aluminium|AL|2.0|Al 2 mm|False||plate.psm",
        "P-100|A|Bracket|Steel|ST|||False|20240301|bracket.par",
        "H-300|A|Bolt M8|Steel|ST|||True||bolt.par",
        "A-110|A|Frame|||||False||frame.asm"}

    ''' <summary>
    ''' P-100 appears twice directly under A-100, so it gets quantity 2, and H-300 under A-110 also
    ''' has 2. Each sub-assembly's children follow it as their own parent rows.
    ''' </summary>
    Private Shared ReadOnly BomLines As String() = {
        "Parent|Item|Rev|Quantity|Unit|Reference",
        "A-100|S-200|B|1|pcs|False",
        "A-100|P-100|A|2|pcs|False",
        "A-100|H-300|A|1|pcs|True",
        "A-100|A-110|A|1|pcs|False",
        "A-110|P-100|A|1|pcs|False",
        "A-110|H-300|A|2|pcs|False"}

    ''' <summary>Initialises the tool on the stand-in with the shipped preferences, writing to a fresh folder without the ready message.</summary>
    Public Sub New()
        Directory.CreateDirectory(_Target)
        Dim prefs As String = Path.Combine(_Target, "prefs")
        Directory.CreateDirectory(prefs)
        ' The shipped preferences are copied with "/tmp/experp" replaced by the test folder, so
        ' output lands there, and with ShowReadyMessage set to False, so no message box waits for
        ' an answer.
        File.WriteAllText(Path.Combine(prefs, "ExpERP.xml"), File.ReadAllText(Path.Combine(DataDir, "ExpERP.xml")) _
            .Replace("/tmp/experp", _Target).Replace("<entry name=""ShowReadyMessage"">True", "<entry name=""ShowReadyMessage"">False"))
        Dim appObj As Object = _App
        ' Initialisation is asserted here once, so a broken preference file fails every test at
        ' setup rather than later.
        Assert.True(New VALRETIA.SETool.ExpERP.VALRETIATool().InitializeToolEx("en-US", appObj, prefs))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete removes the output files and the prefs folder together.
        Directory.Delete(_Target, True)
    End Sub

    Private Function Lines(ByVal Pattern As String) As String()
        ' Pattern is a regular expression anchored at both ends and matched against file names
        ' only. Assert.Single fails the test if the run wrote no file of that name or several.
        Dim found = Directory.GetFiles(_Target).Where(Function(f) Regex.IsMatch(Path.GetFileName(f), "^" & Pattern & "$")).ToList()
        Assert.Single(found)
        Return File.ReadAllLines(found(0))
    End Function

    Private Function FileNames() As String()
        ' Every run of 14 digits, the time stamp, becomes "T", and the names are sorted, so file
        ' sets compare equal whatever the time of the run.
        Return Directory.GetFiles(_Target).Select(Function(f) Regex.Replace(Path.GetFileName(f), "\d{14}", "T")).OrderBy(Function(n) n).ToArray()
    End Function

    ''' <summary>The command on the open document, as the host starts it.</summary>
    Private Sub RunCommand(ByVal DocName As String)
        Dim doc As Object = _App.Open(Path.Combine(DataDir, DocName))
        Dim tool As New VALRETIA.SETool.ExpERP.VALRETIATool()
        Dim appObj As Object = _App
        ' A fresh tool is initialised with the test's preferences, so StartCommand writes into
        ' _Target just as the host-started command would.
        tool.InitializeToolEx("en-US", appObj, Path.Combine(_Target, "prefs"))
        tool.StartCommand(0, doc)
    End Sub

    ''' <summary>TransferHandler with SEModelParser and OutputFormatter on a model, as the command joins them.</summary>
    Private Function Transfer(ByVal DocName As String, ByVal Output As OutputOptions, Optional ByVal Options As TransferOptions = Nothing) As TransferHandler
        Dim doc = CType(_App.Open(Path.Combine(DataDir, DocName)), SolidEdgeFramework_VALRETIA.SolidEdgeDocument)
        ' When no options are given, the shipped configuration is used.
        Dim parser As New SEModelParser(If(Options, ShippedOptions()))
        ' The shared flag GetOccDocuments is set before OccElementInfo is built from the document.
        OccElementInfo.GetOccDocuments = True
        Dim top As OccElementInfo
        ' An assembly gets the assembly constructor; any other document is cast to a part
        ' document.
        If TypeOf doc Is SolidEdgeAssembly_VALRETIA.AssemblyDocument Then
            top = New OccElementInfo(CType(doc, SolidEdgeAssembly_VALRETIA.AssemblyDocument))
        Else
            top = New OccElementInfo(CType(doc, SolidEdgePart_VALRETIA.PartDocument))
        End If
        parser.TopElement = New SETransferElement(top, parser.TConfig, parser.FormatProvider)
        Dim handler As New TransferHandler()
        ' The handler is returned so tests can read ErrorText after the transfer.
        handler.DoTransfer(parser, Output, New OutputFormatter())
        Return handler
    End Function

    ''' <summary>The shipped field configuration (read as the tool reads it).</summary>
    Private Shared Function ShippedOptions() As TransferOptions
        Dim opts As New TransferOptions()
        Dim po As New VALRETIA.Framework.Config.ProgramOptions("ExpERP") With {.GlobalOptType = VALRETIA.Framework.Config.ProgramOptions.OptTypeGlobal.OptTypeXML,
                                                                            .GlobalFileName = Path.Combine(DataDir, "ExpERP.xml")}
        ' Registering opts makes InitializeGlobal fill it from ExpERP.xml. A False result means
        ' the file was not read, and the assertion stops the test there.
        po.AddGlobalOption(opts)
        Assert.True(po.InitializeGlobal(False))
        Return opts
    End Function

    Private Function Output(ByVal Mode As ITransferOutputOptions.eOutputMode, Optional ByVal Nodes As ITransferOutputOptions.eOutputNodeMode = 0,
                            Optional ByVal Bom As ITransferOutputOptions.eOutputBomMode = 0) As OutputOptions
        ' The node and BOM modes default to 0. Headers are on, and the section names appear only
        ' in modes that put both parts into one file, such as OutputPerAll.
        Return New OutputOptions With {.TargetPath = _Target, .OutputGeneralMode = Mode, .OutputNodesMode = Nodes, .OutputBomMode = Bom,
                                       .EnableNodeHeader = True, .EnableBomHeader = True, .NodeSectionName = "[NODES]", .BomSectionName = "[BOM]"}
    End Function

    <Fact>
    Public Sub AssemblyExportWritesNodeAndBomFilesWithSummedQuantities()
        RunCommand("machine.asm")
        ' Both file names are built from the top item A-100, revision C, and a 14-digit time
        ' stamp.
        Assert.Equal(NodeLines, Lines("Nodes_A-100_C_\d{14}\.erp"))
        Assert.Equal(BomLines, Lines("Bom_A-100_C_\d{14}\.erp"))
    End Sub

    <Fact>
    Public Sub DraftExportsTheModelOfItsFirstView()
        RunCommand("machine.dft")
        ' The draft yields the same node lines as machine.asm itself.
        Assert.Equal(NodeLines, Lines("Nodes_A-100_C_\d{14}\.erp"))
    End Sub

    <Fact>
    Public Sub PartExportWritesOneNodeLineAndSeparatorsInValuesBecomeBlanks()
        ' The part is written into the prefs subfolder, so the top-level listings of _Target show
        ' only output files.
        Dim piped As String = Path.Combine(_Target, "prefs", "piped.par")
        File.WriteAllText(piped, "part documentnumber=P-9 revision=A title=""Axle|long"" material=Steel")
        Assert.Equal("", Transfer(piped, Output(ITransferOutputOptions.eOutputMode.OutputIndividual)).ErrorText)
        Assert.Equal({"Nodes_P-9_A_T.erp"}, FileNames())
        ' The title contains "|", the field separator, and it comes out as a blank, so "Axle|long"
        ' is written as "Axle long". Index 1 skips the header.
        Assert.Equal("P-9|A|Axle long|Steel|ST|||False||piped.par", Lines("Nodes_.*")(1))
    End Sub

    <Fact>
    Public Sub SuccessfulExportReturnsTrue()
        Dim doc = CType(_App.Open(Path.Combine(DataDir, "bracket.par")), SolidEdgePart_VALRETIA.PartDocument)
        Dim parser As New SEModelParser(ShippedOptions())
        parser.TopElement = New SETransferElement(New OccElementInfo(doc), parser.TConfig, parser.FormatProvider)
        Assert.True(New TransferHandler().DoTransfer(parser, Output(ITransferOutputOptions.eOutputMode.OutputIndividual), New OutputFormatter()))
    End Sub

    <Fact>
    Public Sub NodeFileThatCannotBeWrittenStopsTheExport()
        ' A folder named Nodes_P-100.temp occupies the name of a file the transfer of P-100 would
        ' write, so writing fails. ThrowsAny accepts any exception type.
        Directory.CreateDirectory(Path.Combine(_Target, "Nodes_P-100.temp"))
        Dim o = Output(ITransferOutputOptions.eOutputMode.OutputIndividual)
        o.NodeFilePattern = "Nodes_{0}.erp"
        Assert.ThrowsAny(Of Exception)(Function() Transfer("bracket.par", o))
    End Sub

    <Fact>
    Public Sub MissingTargetFolderStopsTheExportWithItsMessage()
        Dim o = Output(ITransferOutputOptions.eOutputMode.OutputIndividual)
        o.TargetPath = Path.Combine(_Target, "missing")
        Dim handler As TransferHandler = Nothing
        ' Answering OK collects the message box text. The same text must also be left in
        ' ErrorText.
        Assert.Equal({"Target directory not found"}, Answering(Windows.Forms.DialogResult.OK, Sub() handler = Transfer("bracket.par", o)))
        Assert.Equal("Target directory not found", handler.ErrorText)
    End Sub

    <Fact>
    Public Sub PartWithoutIdentifierGivesTheWarningAndNoFile()
        Dim handler = Transfer("noid.par", Output(ITransferOutputOptions.eOutputMode.OutputIndividual))
        Assert.Contains("noid.par has no unique ID", handler.ErrorText)
        ' GetFiles lists only the top level, so the prefs folder does not count as output.
        Assert.Empty(Directory.GetFiles(_Target))
    End Sub

    <Fact>
    Public Sub OutputPerAllWritesNodesAndBomIntoOneFile()
        Transfer("machine.asm", Output(ITransferOutputOptions.eOutputMode.OutputPerAll))
        ' OutputPerAll writes one file named after A-100 and C: [NODES], the node lines, [BOM],
        ' then the BOM lines.
        Assert.Equal({"[NODES]"}.Concat(NodeLines).Concat({"[BOM]"}).Concat(BomLines), Lines("A-100_C_\d{14}\.erp"))
    End Sub

    <Fact>
    Public Sub FilePerNodeAndBomFilePerAssemblyAreNamedByTheirElement()
        Transfer("machine.asm", Output(ITransferOutputOptions.eOutputMode.OutputIndividual, ITransferOutputOptions.eOutputNodeMode.NodeFilePerNode,
                                       ITransferOutputOptions.eOutputBomMode.SeparateStuctureFiles))
        ' There is one .art file for each of the five unique nodes and one .list file for each of
        ' the two assemblies. Each name carries the top item and revision, then the element's own
        ' id.
        Assert.Equal({"Bom_A-100_C_A-100_T.list", "Bom_A-100_C_A-110_T.list", "Node_A-100_C_A-100_T.art", "Node_A-100_C_A-110_T.art",
                      "Node_A-100_C_H-300_T.art", "Node_A-100_C_P-100_T.art", "Node_A-100_C_S-200_T.art"}, FileNames())
        ' A-110's BOM file holds the header and only its own two rows; S-200's node file holds the
        ' header and its single node line.
        Assert.Equal({BomLines(0), BomLines(5), BomLines(6)}, Lines("Bom_A-100_C_A-110_\d{14}\.list"))
        Assert.Equal({NodeLines(0), NodeLines(2)}, Lines("Node_A-100_C_S-200_\d{14}\.art"))
    End Sub

    ''' <summary>Two parts of one id: the tool asks whether to write anyway; No writes nothing.</summary>
    <Fact>
    Public Sub DuplicateIdAnsweredNoWritesNoFile()
        Dim handler As TransferHandler = Nothing
        ' Exactly one question is expected. Answering No leaves ErrorText empty and writes
        ' nothing.
        Dim asked = Answering(Windows.Forms.DialogResult.No, Sub() handler = Transfer("dupid.asm", Output(ITransferOutputOptions.eOutputMode.OutputIndividual)))
        Assert.Contains("ID P-100 in bracket2.par is already used in bracket.par", Assert.Single(asked))
        Assert.Equal("", handler.ErrorText)
        Assert.Empty(Directory.GetFiles(_Target))
    End Sub

    ''' <summary>One element field of the given source and type read from a document (as written to the file).</summary>
    <Theory>
    <InlineData("plate.psm", "MAT", "thickness", "DOUBLE", "", "2")>
    <InlineData("plate.psm", "MAT", "thickness", "DOUBLE", "0.00", "2.00")>
    <InlineData("bracket.par", "PROP", "CreationDate", "DATE", "dd.MM.yyyy", "01.03.2024")>
    <InlineData("bracket.par", "PROP", "Subject", "UOM", "pcs", "pcs")>
    <InlineData("bracket.par", "MAT", "name", "TRANSLATE", "Aluminium=AL", "Steel")>
    <InlineData("bolt.par", "PROP", "Hardware", "BOOL", "", "True")>
    Public Sub FieldTypesFormatTheValue(Doc As String, Element As String, Name As String, Type As String, Format As String, Expected As String)
        Dim opts = ShippedOptions()
        ' Only this one field is configured, so the value read shows how its SourceType and
        ' TargetFormat shape the output. For example, a thickness of 2 formatted with "0.00" gives
        ' "2.00", and "Aluminium=AL" leaves Steel unchanged.
        Dim field As New ITransferOptions.TransferField With {.Name = "F", .SourceElement = Element, .SourceName = Name, .SourceType = Type, .TargetFormat = Format}
        opts.ElementFields = New List(Of ITransferOptions.TransferField) From {field}
        Dim parser As New SEModelParser(opts)
        OccElementInfo.GetOccDocuments = True
        Dim model = _App.Open(Path.Combine(DataDir, Doc))
        Dim occ = If(TypeOf model Is SEStandIn.PartDocument, New OccElementInfo(CType(model, SolidEdgePart_VALRETIA.PartDocument)),
                     New OccElementInfo(CType(model, SolidEdgePart_VALRETIA.SheetMetalDocument)))
        Dim data As New ITransferOptions.TransferFieldData
        ' Invariant culture for both element and value keeps formats such as "2.00" and
        ' "01.03.2024" the same on every machine.
        Call New SETransferElement(occ, opts, CultureInfo.InvariantCulture).GetElementValue(field, CultureInfo.InvariantCulture, data)
        Assert.Equal(Expected, data.OutValue)
    End Sub
End Class
