' Example of 010 (VALRETIA.SolidEdge.Teamcenter): the PDM state (GetTCState, SEVersion, CachePath)
' on the SE stand-in without and with Teamcenter mode, the calls that ask the PDM (revisions,
' dataset names, loading into the cache, item/revision and dataset of a cached file), the type
' dictionary (Data/pdm/Admin/PDMItemTypesInfo.xml beside the cache Data/pdm/cache) and IxfInfo on
' the metadata of a document in both forms (Data/metadata/100200_B.par.XML and .IXF). The stand-in
' PDM's server store is Data/pdm/server/<item>/<revision>/<files>.

Module Program
    ''' <summary>
    ''' BaseDir is the folder the program runs from. Rel strips it from every printed path, and
    ''' DataDir points to the Data folder below it.
    ''' </summary>
    Private BaseDir As String = AppDomain.CurrentDomain.BaseDirectory
    Private DataDir As String = Path.Combine(BaseDir, "Data")

    Sub Main()
        Dim pdmDir As String = Path.Combine(DataDir, "pdm")
        Dim cache As String = Path.Combine(pdmDir, "cache")
        ' The cache is removed at each start. The LoadFileToCache calls below then fill it afresh,
        ' and the printed paths and checked-out states do not depend on an earlier run.
        If Directory.Exists(cache) Then Directory.Delete(cache, True)

        Title("GetTCState on the stand-in without Teamcenter")
        Dim plain As New SEStandIn.Application()
        Console.WriteLine("state {0}; SEVersion {1} (application version {2})", SE_Teamcenter.GetTCState(plain), SE_Teamcenter.SEVersion, plain.Version)

        Title("GetTCState on the stand-in in Teamcenter mode (cache Data/pdm/cache)")
        Dim pdm As New TeamcenterTCE With {.CachePath = cache, .ServerFolder = Path.Combine(pdmDir, "server")}
        Dim app As New TeamcenterApplication(pdm)
        State(app, "Teamcenter mode off")
        pdm.Active = True
        State(app, "mode on, no server reachable")
        pdm.ServerVersion = "V13000.3.0.8"
        pdm.ServerRelease = "13.3"
        State(app, "server connected, no document open")
        app.Open(Path.Combine(DataDir, "local", "plate.par"))
        State(app, "server connected, plate.par open")

        Title("GetTCTypeDictionary: Admin/PDMItemTypesInfo.xml beside the cache folder")
        ' The dictionary is kept in types because the IxfInfo section reuses it to show a display
        ' name when the metadata gives none.
        Dim types As Dictionary(Of String, String) = SE_Teamcenter.GetTCTypeDictionary(app.SolidEdgeTCE)
        For Each kv In types
            Console.WriteLine("{0} -> {1}", kv.Key, kv.Value)
        Next

        Title("Asking the PDM (server store Data/pdm/server)")
        Console.WriteLine("GetRevisions 100200: {0}", String.Join(", ", SE_Teamcenter.GetRevisions(pdm, "100200")))
        Console.WriteLine("GetDatasetNames 100200/B: {0}", String.Join(", ", SE_Teamcenter.GetDatasetNames(pdm, "100200", "B")))
        ' The fourth argument is a regular expression, so "\.dft$" keeps only dataset names that
        ' end in .dft.
        Console.WriteLine("GetDatasetNames 100200/B filter \.dft$: {0}", String.Join(", ", SE_Teamcenter.GetDatasetNames(pdm, "100200", "B", "\.dft$")))
        Dim cachedPar As String = SE_Teamcenter.LoadFileToCache(pdm, "100200", "B", "100200_B.par")
        ' IsTeamCenterFileCheckedOut returns a number; comparing it with 1 prints it as True or
        ' False.
        Console.WriteLine("LoadFileToCache 100200/B 100200_B.par: {0} (checked out: {1})", Rel(cachedPar), pdm.IsTeamCenterFileCheckedOut(cachedPar) = 1)
        Dim cachedDft As String = SE_Teamcenter.LoadFileToCache2(pdm, "100200", "A", "100200_A.dft")
        Console.WriteLine("LoadFileToCache2 100200/A 100200_A.dft: {0} (checked out: {1})", Rel(cachedDft), pdm.IsTeamCenterFileCheckedOut(cachedDft) = 1)
        For Each file In {cachedPar, cachedDft, Path.Combine(DataDir, "local", "plate.par")}
            ' The three variables are declared inside the loop, so each file starts from empty
            ' strings. A file whose values the calls leave unset prints '' rather than the
            ' previous file's values.
            Dim itemId As String = "", revId As String = "", dataset As String = ""
            SE_Teamcenter.GetDocumentID(pdm, file, itemId, revId)
            SE_Teamcenter.GetDatasetNameFromFilename(pdm, file, dataset)
            Console.WriteLine("GetDocumentID/GetDatasetNameFromFilename {0}: item '{1}' revision '{2}' dataset '{3}'", Rel(file), itemId, revId, dataset)
        Next

        Title("Last revision by a revision pattern (obsolete calls) and RevNumbers")
        Dim found As String = ""
        ' found is filled by the call with the revision it settled on for the pattern, and that
        ' revision is printed beside the dataset names.
        Dim names As ArrayList = SE_Teamcenter.GetDatasetNamesOfLastRevision(app, "100200", "A", "", found)
        Console.WriteLine("GetDatasetNamesOfLastRevision 100200 pattern A: revision {0}: {1}", found, String.Join(", ", names.ToArray()))
        Dim loaded As String = SE_Teamcenter.LoadDatasetOfLastRevisionToCache(app, "100300", "A", "", "100300_A.par", found)
        Console.WriteLine("LoadDatasetOfLastRevisionToCache 100300 pattern A 100300_A.par: revision {0}, {1} (in cache: {2})", found, Rel(loaded), File.Exists(loaded))
        For Each pattern In {"A", "1NN", "N.A"}
            Dim rev As New SE_Teamcenter.RevNumbers With {.Pattern = pattern, .RevPatternSep = "-"}
            Dim seq As New List(Of String)
            ' Revision is read before NextRev, so each printed sequence starts with the pattern's
            ' first revision and then shows three steps.
            For i As Integer = 1 To 4
                seq.Add(rev.Revision)
                rev.NextRev()
            Next
            Console.WriteLine("RevNumbers {0} (separator -): {1}", pattern, String.Join(", ", seq))
        Next

        Title("IxfInfo: the metadata of Data/metadata/100200_B.par; SEVersion selects the file")
        For Each version In {219, 105}
            ' SEVersion is shared state that IxfInfo reads, so it must be set before the
            ' constructor runs. IXFFileExt is printed afterwards to show which metadata file was
            ' chosen. The loop leaves SEVersion at 105.
            SE_Teamcenter.SEVersion = version
            Dim info As New SE_Teamcenter.IxfInfo(Path.Combine(DataDir, "metadata", "100200_B.par"))
            Console.WriteLine("SEVersion {0}: reads 100200_B.par.{1}", version, SE_Teamcenter.IxfInfo.IXFFileExt)
            Console.WriteLine("  item {0} '{1}' ({2}), type {3} display name '{4}'{5}", info.ItemID, info.ItemName, info.ItemDescription, info.ItemType, info.ItemTypeDisplayName,
                              If(info.ItemTypeDisplayName = "" AndAlso types.ContainsKey(info.ItemType), " (type dictionary: '" & types(info.ItemType) & "')", ""))
            Console.WriteLine("  revision {0} '{1}' type {2} '{3}', status '{4}'", info.RevisionID, info.RevisionObjString, info.RevisionType, info.RevisionDescription, info.RevisionStatus)
            ' FileTCDateSeconds is counted in Unix seconds, so it is converted with
            ' FromUnixTimeSeconds and printed as UTC.
            Console.WriteLine("  dataset '{0}' '{1}', TC time {2} ({3:yyyy-MM-dd HH:mm:ss} UTC)", info.DSName, info.DSDescription, info.FileTCDateSeconds, DateTimeOffset.FromUnixTimeSeconds(info.FileTCDateSeconds).UtcDateTime)
            Console.WriteLine("  checked out here {0}, elsewhere {1}, by '{2}'", info.CheckedOut, info.CheckedOutOther, info.CheckedOutByUser)
        Next
    End Sub

    Private Sub State(app As SEStandIn.Application, label As String)
        Dim mode As SE_Teamcenter.ETCMode = SE_Teamcenter.GetTCState(app)
        ' CachePath is shared and read only after GetTCState, so each line shows the path as it
        ' stands at that step.
        Console.WriteLine("{0}: {1}; CachePath '{2}'", label, mode, Rel(SE_Teamcenter.CachePath))
    End Sub

    Private Sub Title(text As String)
        Console.WriteLine()
        Console.WriteLine("== " & text)
    End Sub

    ''' <summary>A path below the program's folder, relative to it (forward slashes).</summary>
    Private Function Rel(p As String) As String
        ' A null or empty path, such as a load that returned nothing, prints as an empty string.
        If String.IsNullOrEmpty(p) Then Return ""
        ' Every occurrence of BaseDir is removed and backslashes become slashes, so BaseDir &
        ' "Data\pdm\cache\x.par" prints as Data/pdm/cache/x.par.
        Return p.Replace(BaseDir, "").Replace("\", "/")
    End Function
End Module
