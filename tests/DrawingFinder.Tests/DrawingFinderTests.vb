''' <summary>
''' Drawing Finder's model list on the SE stand-in: the assembly in Data\ holds a bracket twice,
''' a sheet-metal cover and a frame sub-assembly (a rail and the same bracket); drawings exist for
''' the machine, the bracket and the rail.
''' </summary>
Public Class DrawingFinderTests

    ''' <summary>A copy of the data folder, so file times can be set.</summary>
    Private Shared Function CopyData(Optional prefix As String = "dftmgr_") As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), prefix & Guid.NewGuid().ToString("N"))
        Dim src As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")
        For Each f In Directory.GetFiles(src, "*", SearchOption.AllDirectories)
            Dim target As String = Path.Combine(dir, f.Substring(src.Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.Copy(f, target)
        Next
        Return dir
    End Function

    ''' <summary>Reads the opened assembly as the form does, to the given depth (0: all levels).</summary>
    Private Shared Function ReadElements(dir As String, depth As Integer) As ElementData
        Dim app As New SEStandIn.Application()
        app.Open(Path.Combine(dir, "machine.asm"))
        Dim data As New ElementData With {.MaximalAsmLevelToRead = depth, .DoNotActivateOccurences = False, .StandardElementDisplayName = "Model"}
        data.SEStatusNames.AddRange({"0", "1", "2", "3", "4", "5", "6"})
        data.SetTopDocument(app, 219, ModelInfoFactory.EManagedMode.Unmanaged)
        data.ReadAssemblyElements(app)
        Return data
    End Function

    Private Shared Function Drawings(data As ElementData) As Dictionary(Of String, String)
        Return data.ElementDict.Values.ToDictionary(Function(m) m.ModelFile.FileName,
                                                     Function(m) String.Join(",", m.DependentFiles.Select(Function(d) d.FileName)))
    End Function

    ''' <summary>The tool lower-cases paths, as on Windows; the data lies under a folder name with capitals.</summary>
    <Fact>
    Public Sub EachUniqueModelWithItsDrawings()
        Dim found = Drawings(ReadElements(CopyData("DftMgr_Data_"), 0))
        Assert.Equal(New String() {"bracket.par", "cover.psm", "frame.asm", "machine.asm", "rail.par"}, found.Keys.OrderBy(Function(k) k).ToArray())
        Assert.Equal("machine.dft", found("machine.asm"))
        Assert.Equal("bracket.dft", found("bracket.par"))
        Assert.Equal("rail.dft", found("rail.par"))
        Assert.Equal("", found("cover.psm"))
        Assert.Equal("", found("frame.asm"))
    End Sub

    <Fact>
    Public Sub DepthOneLeavesTheSubAssemblyUnwalked()
        Dim data = ReadElements(CopyData(), 1)
        Assert.False(data.AllLevelsParsed)
        Assert.DoesNotContain("rail.par", Drawings(data).Keys)
        Assert.Contains("frame.asm", Drawings(data).Keys)
    End Sub

    <Fact>
    Public Sub RepeatedDocumentIsOneEntryWithAllItsOccurrencesCounted()
        Dim app As New SEStandIn.Application()
        Dim asm = CType(app.Open(Path.Combine(CopyData(), "machine.asm")), SolidEdgeAssembly_VALRETIA.AssemblyDocument)
        Dim parser As New SEAssemblyParser()
        parser.ParserOptions.VisitEachNode = True
        parser.TraverseAssembly(asm)
        Dim bracket = parser.DocumentInfos.Values.Single(Function(d) d.FileName = "bracket.par")
        Assert.Equal(5, parser.DocumentInfos.Count)
        Assert.Equal(3, bracket.TotalOccCount)
        Assert.Equal(2, parser.MaximalLevelCount)
    End Sub

    <Fact>
    Public Sub DrawingOlderThanItsModelIsOutOfDate()
        Dim dir = CopyData()
        File.SetLastWriteTime(Path.Combine(dir, "parts", "bracket.dft"), New DateTime(2020, 1, 1))
        File.SetLastWriteTime(Path.Combine(dir, "parts", "bracket.par"), New DateTime(2021, 1, 1))
        File.SetLastWriteTime(Path.Combine(dir, "frame", "rail.par"), New DateTime(2020, 1, 1))
        File.SetLastWriteTime(Path.Combine(dir, "frame", "rail.dft"), New DateTime(2021, 1, 1))
        Dim rows = ReadElements(dir, 0).GenerateDisplayList()
        Assert.True(rows.Single(Function(r) r.ModelFile.FileName = "bracket.par").DraftIsOutOfDate)
        Assert.False(rows.Single(Function(r) r.ModelFile.FileName = "rail.par").DraftIsOutOfDate)
    End Sub
End Class
