' Wraps the CAD application's TCE automation object to detect the PDM connection state and to
' list, look up and download datasets of items and revisions into the local cache. GetTCState must
' run first: it stores the module-wide _TCMode and CachePath, which gate and feed GetRevisions,
' GetDatasetNames, the LoadFileToCache methods and the obsolete last-revision helpers. Those
' methods return empty results unless the mode is UserLoggedIn. Setting SEVersion also sets the
' shared IxfInfo extension, so IxfInfo reads the side-car metadata file matching that version.
' RevNumbers produces successive revision IDs from a pattern such as "A" or "NN.A", which the
' obsolete helpers use to probe revisions until the server returns no files. Most failures are
' swallowed and become empty strings, empty lists or Nothing.
Imports SolidEdgeFramework_VALRETIA

Imports VALRETIA.SolidEdge.Teamcenter.SE_Teamcenter

Public Module SE_Teamcenter
    ''' <summary>
    ''' GetTCState leaves NoTeamcenter once it has read the version, moves to TeamcenterOff once it
    ''' reaches the TCE object, and reaches UserLoggedIn only by way of TeamcenterOn. UserLoggedIn
    ''' is the only state that unlocks the query and download methods.
    ''' </summary>
    Public Enum ETCMode
        NoTeamcenter
        TeamcenterOff
        TeamcenterOn
        TeamcenterOffline
        UserLoggedIn
    End Enum

    ''' <summary>
    ''' These are bit flags (powers of two) that can be OR-ed together. DoNotShowUnableToExportDlg
    ''' is passed to DownladDocumentsFromServerWithOptions as its decimal string "2".
    ''' </summary>
    Private Const COImplicit As Integer = 1
    Private Const DoNotShowUnableToExportDlg As Integer = 2
    Private Const DoNotContinue As Integer = 4
    Private Const RevisionReplace As Integer = 8
    Private Const DoNotExpandAllGRMs As Integer = 16
    Private Const DownloadOnlyNon3dlinks As Integer = 32

    ''' <summary>
    ''' Zero means not yet known. GetTCState fills it from the application's major version, but only
    ''' when it is still zero.
    ''' </summary>
    Private _SEVersion As Integer = 0 'e.g. 106
    Public Property SEVersion As Integer
        Get
            Return _SEVersion
        End Get

        Set(value As Integer)
            _SEVersion = value
            ' The threshold selects the side-car extension shared by every IxfInfo. A value of 106
            ' or above gives ".XML", e.g. 110 makes IxfInfo read "a.par.XML"; anything lower gives
            ' ".IXF".
            If value >= 106 Then
                IxfInfo.IXFFileExt = ".XML"
            Else
                IxfInfo.IXFFileExt = ".IXF"
            End If
        End Set
    End Property


    Public CachePath As String = "" 'Set by GetTCState when the Teamcenter cache is available
    ''' <summary>
    ''' Module-wide state written only by GetTCState and read by every gated method. It persists
    ''' between calls, so a stale value stays in effect until GetTCState runs again.
    ''' </summary>
    Private _TCMode As ETCMode = ETCMode.NoTeamcenter

    ''' <summary>
    ''' Probes the connection in steps and returns the furthest state reached. Any exception stops
    ''' the probe and returns the state reached so far. _TCMode is reset before the version is read,
    ''' so a failure there yields NoTeamcenter; CachePath is cleared and refilled on every call
    ''' after that point.
    ''' </summary>
    Public Function GetTCState(oApp As SolidEdgeFramework_VALRETIA.Application) As ETCMode

        Dim oTCE As SolidEdgeFramework_VALRETIA.SolidEdgeTCE = Nothing
        Dim bIsActive As Boolean

        Dim VersionText As String = ""
        Dim ReleaseText As String = ""
        
        _TCMode = ETCMode.NoTeamcenter
        Try

            ' Computed only once, and the setter also fixes the IxfInfo extension. For example, a
            ' version string whose major part is 110 gives SEVersion 110.
            If _SEVersion = 0 Then SEVersion = New Version(oApp.Version).Major

            CachePath = ""
            ' Set before SolidEdgeTCE is touched, so reaching this point and then failing still
            ' reports TeamcenterOff rather than NoTeamcenter.
            _TCMode = ETCMode.TeamcenterOff
            oTCE = oApp.SolidEdgeTCE
            oTCE.GetTeamCenterMode(bIsActive)
            If bIsActive = True Then
                oTCE.GetTeamcenterVersion(VersionText, ReleaseText)
                ' An active mode with an empty version text counts as offline, but only if a cache
                ' path exists. With no cache path the result stays TeamcenterOff.
                If String.IsNullOrEmpty(VersionText) Then
                    oTCE.GetPDMCachePath(CachePath)
                    If CachePath <> "" Then
                        _TCMode = ETCMode.TeamcenterOffline
                    End If
                Else
                    _TCMode = ETCMode.TeamcenterOn

                    ' Need at least part of the TC API awake to check whether user logged in
                    ' Open document (not Teamcenter:: document) <-- This 'wakes up' the API
                    Dim oDocs As SolidEdgeFramework_VALRETIA.Documents = oApp.Documents
                    ' With no document open, the login check is skipped and the mode stays
                    ' TeamcenterOn. Gated methods then return empty results until a document is
                    ' open and GetTCState runs again.
                    If oDocs.Count > 0 Then
                        oTCE.GetPDMCachePath(CachePath)

                        If CachePath <> "" Then
                            _TCMode = ETCMode.UserLoggedIn
                        End If
                    End If
                    ReleaseCOM(oDocs)

                End If
            End If

        Catch ex1 As System.Runtime.InteropServices.COMException
        Catch ex2 As System.Exception

        Finally
            ' Runs on success and on failure alike, releasing the TCE wrapper. The oApp object
            ' itself is left to the caller.
            ReleaseCOM(oTCE)
        End Try
        Return _TCMode
    End Function


    ''' <summary>
    ''' Maps internal item type names to display names read from PDMItemTypesInfo.xml in the Admin
    ''' folder beside the cache folder; e.g. cache path C:\Cache\Pdm gives
    ''' C:\Cache\Admin\PDMItemTypesInfo.xml. Returns Nothing when the file is absent or the root
    ''' element differs. A parse error after the dictionary is created returns the entries added so
    ''' far.
    ''' </summary>
    Public Function GetTCTypeDictionary(oTC As SolidEdgeFramework_VALRETIA.SolidEdgeTCE) As Dictionary(Of String, String)
        'A Dictionary that will convert internal type name to user define Type name.
        Dim oTypeDic As Dictionary(Of String, String) = Nothing
        Dim PDMPath As String = ""

        oTC.GetPDMCachePath(PDMPath)

        ' This is outside the Try, so a cache path that cannot be resolved raises its exception to
        ' the caller.
        Dim AdminPath As String = System.IO.Path.Combine(System.IO.Directory.GetParent(PDMPath).FullName, "Admin")
        Dim TypeInfoFile As String = System.IO.Path.Combine(AdminPath, "PDMItemTypesInfo.xml")
        If System.IO.Directory.Exists(AdminPath) AndAlso System.IO.File.Exists(TypeInfoFile) Then
            ' Load file with admin info
            Dim xmlDoc As New Xml.XmlDocument
            ' Turns off resolution of external entities and DTDs while loading.
            xmlDoc.XmlResolver = Nothing
            Try
                xmlDoc.Load(TypeInfoFile)
                Dim xmlRoot As Xml.XmlNode = xmlDoc.DocumentElement()
                If xmlRoot.Name = "TcItemTypesInfo" Then
                    oTypeDic = New Dictionary(Of String, String)
                    Dim xmlTypes As Xml.XmlElement = CType(xmlRoot.SelectSingleNode("TcFamily"), Xml.XmlElement)
                    ' Expected shape: the first child of each family entry holds the data-type
                    ' nodes, each node's text is the key, and its first attribute is the display
                    ' name. Family entries with no children are skipped.
                    For Each ChildNode As Xml.XmlNode In xmlTypes.ChildNodes
                        If ChildNode.HasChildNodes Then
                            For Each DataTypeNode As Xml.XmlNode In ChildNode.ChildNodes(0).ChildNodes
                                ' When an internal name appears more than once, the first display
                                ' name seen is kept.
                                If Not oTypeDic.ContainsKey(DataTypeNode.InnerText) Then
                                    oTypeDic.Add(DataTypeNode.InnerText, DataTypeNode.Attributes.Item(0).Value)
                                End If
                            Next
                        End If
                    Next
                End If

            Catch ex As Exception
            End Try
        End If

        Return oTypeDic
    End Function


    Public Sub GetDocumentID(oTC As SolidEdgeFramework_VALRETIA.SolidEdgeTCE, FilePath As String, ByRef ItemID As String, ByRef RevID As String)
        ' Outputs are cleared first, so a Nothing oTC or a failing call leaves empty IDs rather
        ' than the caller's old values.
        ItemID = ""
        RevID = ""
        Try
            If Not oTC Is Nothing Then
                oTC.GetDocumentUID(FilePath, ItemID, RevID)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Sub GetDatasetNameFromFilename(ByRef oTC As SolidEdgeFramework_VALRETIA.SolidEdgeTCE, FilePath As String, ByRef DatasetName As String)
        ' Same pattern as GetDocumentID: DatasetName stays empty when oTC is Nothing or the call
        ' fails.
        DatasetName = ""
        Try
            If Not oTC Is Nothing Then
                oTC.GetDatasetNameFromCookie(FilePath, DatasetName)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Lists the revision IDs of an item. Returns an empty list unless SEVersion is at least 108,
    ''' ItemId is non-empty and the mode is UserLoggedIn. An exception ends the loop and returns
    ''' whatever was collected, never Nothing.
    ''' </summary>
    Public Function GetRevisions(oTC As SolidEdgeFramework_VALRETIA.SolidEdgeTCE, ItemId As String) As List(Of String)
        GetRevisions = New System.Collections.Generic.List(Of String)
        Dim filter(0 To 0, 0 To 1) As Object
        Dim revisionslist As Object = Nothing

        Try
            If _SEVersion >= 108 And
                Not String.IsNullOrEmpty(ItemId) AndAlso
                _TCMode = ETCMode.UserLoggedIn Then
                ' A one-row name/value filter: column 0 holds the attribute name and column 1 the
                ' value to match.
                filter(0, 0) = "item_id"
                filter(0, 1) = ItemId
                oTC.GetAllRevisions(filter, "", revisionslist)

                If Not revisionslist Is Nothing Then
                    Dim revisions(,) As String = CType(revisionslist, Object(,)) ' Marshalling could have been done on the cpp side of the code, otherwise it is what it is
                    ' The result is read as a two-column array. Length / 2 gives the row count,
                    ' e.g. 6 elements gives rows 0 to 2, and column 0 of each row is taken as the
                    ' revision ID.
                    For i As Integer = 0 To revisionslist.Length / 2 - 1 Step 1
                        GetRevisions.Add(CStr(revisionslist(i, 0)))
                    Next
                End If
            End If
        Catch ex1 As System.Exception
        End Try

    End Function


    ''' <summary>
    ''' Returns an empty list unless logged in; otherwise every dataset name of the revision,
    ''' lowercased.
    ''' </summary>
    Public Function GetDatasetNames(oTC As SolidEdgeFramework_VALRETIA.SolidEdgeTCE, ItemID As String, Rev As String) As List(Of String)

        GetDatasetNames = New System.Collections.Generic.List(Of String)

        If _TCMode = ETCMode.UserLoggedIn Then
            GetDatasetNames = GetFilteredDatasetNames(oTC, ItemID, Rev, "")

        End If
    End Function


    ''' <summary>
    ''' Filter is a regular expression tested against the original-case name, and a match anywhere
    ''' in the name keeps it; e.g. "\.par$" keeps names ending in .par. An empty Filter keeps every
    ''' name.
    ''' </summary>
    Public Function GetDatasetNames(oTC As SolidEdgeFramework_VALRETIA.SolidEdgeTCE, ItemID As String, Rev As String, Filter As String) As List(Of String)
        GetDatasetNames = New System.Collections.Generic.List(Of String)

        If _TCMode = ETCMode.UserLoggedIn Then
            GetDatasetNames = GetFilteredDatasetNames(oTC, ItemID, Rev, Filter)

        End If
    End Function

    ''' <summary>
    ''' Downloads one named dataset into the cache and returns its cache path. Returns an empty
    ''' string when not logged in, when fileName is empty, or when no file exists at the path
    ''' afterwards. Server exceptions are not caught here.
    ''' </summary>
    Public Function LoadFileToCache(oTC As SolidEdgeFramework_VALRETIA.SolidEdgeTCE, itemID As String, rev As String, fileName As String) As String

        LoadFileToCache = ""
        If _TCMode = ETCMode.UserLoggedIn AndAlso Not String.IsNullOrEmpty(fileName) Then


            ' The path comes from CachePath as set by GetTCState, e.g. C:\Cache with a.par gives
            ' C:\Cache\a.par. It is checked for existence only after the download.
            LoadFileToCache = CachePath & "\" & fileName
            oTC.CheckOutDocumentsFromTeamCenterServer(itemID, rev, True, fileName, SolidEdgeFramework_VALRETIA.DocumentDownloadLevel.seItemInformationOnly)

            If Not System.IO.File.Exists(LoadFileToCache) Then
                LoadFileToCache = ""
            End If
        End If
    End Function

    ''' <summary>
    ''' Same contract as LoadFileToCache, but uses the options download, passing the flags as a
    ''' decimal string along with a 1×1 output array.
    ''' </summary>
    Public Function LoadFileToCache2(oTC As SolidEdgeFramework_VALRETIA.SolidEdgeTCE, itemID As String, rev As String, fileName As String) As String

        LoadFileToCache2 = ""
        If _TCMode = ETCMode.UserLoggedIn AndAlso Not String.IsNullOrEmpty(fileName) Then
            LoadFileToCache2 = CachePath & "\" & fileName
            Dim Out(0 To 0, 0 To 0) As Object
            oTC.DownladDocumentsFromServerWithOptions(itemID, rev, fileName, CStr(DoNotShowUnableToExportDlg), "", True, False, &H0, Out)
            If Not System.IO.File.Exists(LoadFileToCache2) Then
                LoadFileToCache2 = ""
            End If
        End If
    End Function


    ''' <summary>
    ''' Shared by both GetDatasetNames overloads. A failing server call or a Nothing result gives an
    ''' empty list, never Nothing.
    ''' </summary>
    Private Function GetFilteredDatasetNames(oTC As SolidEdgeFramework_VALRETIA.SolidEdgeTCE, ItemID As String, Rev As String, Filter As String) _
            As System.Collections.Generic.List(Of String)

        GetFilteredDatasetNames = New System.Collections.Generic.List(Of String)

        ' Gets all datasets for item int TeamCenter server, return datasets in ItemIDArray, and the count number of dataset
        Dim lCount As Long
        Dim ItemIDArray As Object = Nothing

        Try
            oTC.GetListOfFilesFromTeamcenterServer(ItemID, Rev, ItemIDArray, lCount)
        Catch ex As System.Exception

        End Try


        If ItemIDArray Is Nothing Then Exit Function
        ' Names are stored lowercased, so callers must compare them against lowercase names.
        For Each DocFilename As Object In ItemIDArray
            If String.IsNullOrEmpty(Filter) Then
                GetFilteredDatasetNames.Add(DocFilename.ToString.ToLower)
            ElseIf Text.RegularExpressions.Regex.IsMatch(CStr(DocFilename), Filter) Then
                GetFilteredDatasetNames.Add(DocFilename.ToString.ToLower)
            End If
        Next


    End Function

    ''' <summary>
    ''' Releases only runtime callable wrappers; Nothing and managed objects are ignored. A released
    ''' wrapper must not be used again.
    ''' </summary>
    Private Sub ReleaseCOM(ByVal this As Object)
        If this IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(this) Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(this)
        End If
    End Sub

    ''' <summary>
    ''' Finds the last revision that has files, downloads Filename from it with the checkout call,
    ''' returns the cache path and sets FoundRevision. The path is returned without checking that
    ''' the file exists. Listed names are lowercased and Contains is case-sensitive, so only an
    ''' all-lowercase Filename is found.
    ''' </summary>
    <Obsolete("Use new method")>
    Public Function LoadDatasetOfLastRevisionToCacheSE(oApp As SolidEdgeFramework_VALRETIA.Application, ItemID As String, RevFormat As String, RevSeparator As String, Filename As String, ByRef FoundRevision As String) As String
        Dim oTCE As SolidEdgeFramework_VALRETIA.SolidEdgeTCE = Nothing

        LoadDatasetOfLastRevisionToCacheSE = ""
        FoundRevision = ""
        If _TCMode = ETCMode.UserLoggedIn Then
            Dim FoundRevID As String = ""
            Try
                oTCE = oApp.SolidEdgeTCE
                Dim TeamCenterFilenames As ArrayList = _GetDatasetNamesOfLastRevision(oTCE, ItemID, RevFormat, RevSeparator, FoundRevID)
                ' A Nothing list from the helper throws here, and the exception is caught, giving
                ' an empty result.
                If TeamCenterFilenames.Contains(Filename) Then
                    FoundRevision = FoundRevID
                    LoadDatasetOfLastRevisionToCacheSE = CachePath & "\" & Filename
                    oTCE.CheckOutDocumentsFromTeamCenterServer(ItemID, FoundRevID, True, Filename, SolidEdgeFramework_VALRETIA.DocumentDownloadLevel.seItemInformationOnly)

                End If
            Catch ex2 As System.Exception
            Finally
                ReleaseCOM(oTCE)
            End Try

        End If

    End Function

    ''' <summary>
    ''' Same as LoadDatasetOfLastRevisionToCacheSE, except the lookup ignores case and the file is
    ''' fetched with the options download.
    ''' </summary>
    <Obsolete("Use new method")>
    Public Function LoadDatasetOfLastRevisionToCache(oApp As SolidEdgeFramework_VALRETIA.Application, ItemID As String, RevFormat As String, RevSeparator As String, Filename As String, ByRef FoundRevision As String) As String
        Dim oTCE As SolidEdgeFramework_VALRETIA.SolidEdgeTCE = Nothing
        LoadDatasetOfLastRevisionToCache = ""
        FoundRevision = ""
        If _TCMode = ETCMode.UserLoggedIn Then
            Dim FoundRevID As String = ""
            Try
                oTCE = oApp.SolidEdgeTCE
                Dim TeamCenterFilenames As ArrayList = _GetDatasetNamesOfLastRevision(oTCE, ItemID, RevFormat, RevSeparator, FoundRevID)
                ' Filename is lowercased for the lookup to match the lowercased list, while the
                ' returned path keeps the caller's casing.
                If TeamCenterFilenames.Contains(Filename.ToLower()) Then
                    FoundRevision = FoundRevID
                    LoadDatasetOfLastRevisionToCache = CachePath & "\" & Filename
                    Dim Out(0 To 0, 0 To 0) As Object
                    oTCE.DownladDocumentsFromServerWithOptions(ItemID, FoundRevID, Filename, CStr(DoNotShowUnableToExportDlg), "", True, False, &H0, Out)

                End If
            Catch ex As System.Exception
            Finally
                ReleaseCOM(oTCE)
            End Try

        End If

    End Function





    ''' <summary>
    ''' Public wrapper that obtains and releases the TCE object around
    ''' _GetDatasetNamesOfLastRevision. Returns Nothing unless logged in, and Nothing on failure.
    ''' </summary>
    <Obsolete("Use new methods")>
    Public Function GetDatasetNamesOfLastRevision(oApp As SolidEdgeFramework_VALRETIA.Application, ItemID As String, RevFormat As String, RevSeparator As String, ByRef FoundRevID As String) As System.Collections.ArrayList
        Dim oTCE As SolidEdgeFramework_VALRETIA.SolidEdgeTCE = Nothing
        GetDatasetNamesOfLastRevision = Nothing
        If _TCMode = ETCMode.UserLoggedIn Then
            Try
                oTCE = oApp.SolidEdgeTCE
                GetDatasetNamesOfLastRevision = _GetDatasetNamesOfLastRevision(oTCE, ItemID, RevFormat, RevSeparator, FoundRevID)
            Catch ex As System.Exception
            Finally
                ReleaseCOM(oTCE)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Walks revisions in pattern order from the first, remembering the last one that returned
    ''' files, and stops at the first with none. For example, pattern "A" with files at A and B but
    ''' none at C gives FoundRevID "B", whose names are then listed in lowercase. An
    ''' OverflowException from NextRev when the pattern runs out is caught and gives Nothing.
    ''' </summary>
    <Obsolete("Use new methods")>
    Private Function _GetDatasetNamesOfLastRevision(oTC As SolidEdgeFramework_VALRETIA.SolidEdgeTCE, ItemID As String, RevFormat As String, RevSeparator As String, ByRef FoundRevID As String) As System.Collections.ArrayList
        Dim lCount As Long
        Dim ItemIDArray As Object = Nothing
        Dim ABCRev As String = ""
        Dim revnum As New RevNumbers

        Try
            _GetDatasetNamesOfLastRevision = Nothing

            revnum.Pattern = RevFormat
            revnum.RevPatternSep = RevSeparator
            ' Resets the counters again after the Pattern setter already did. The separator
            ' affects only how Revision is rendered.
            revnum.Init()

            Do
                'GetListOfFilesFromTeamcenterServer is messed up.  When it returns an error it leaves 
                'The last value in the Array of lcount and increases the array dimensions by 1
                'However.  It does not erase the first value which was not filled by the
                'Fn.  Therefore You must erase the array and dimension it again to get
                'The correct array size.

                oTC.GetListOfFilesFromTeamcenterServer(ItemID, revnum.Revision, ItemIDArray, lCount)
                If lCount > 0 Then ABCRev = revnum.Revision
                ItemIDArray = Nothing
                revnum.NextRev()
            Loop Until lCount = 0

            ' FoundRevID is set before the final query, so the caller receives it even if that
            ' query then fails.
            FoundRevID = ABCRev
            ItemIDArray = Nothing
            oTC.GetListOfFilesFromTeamcenterServer(ItemID, FoundRevID, ItemIDArray, lCount)

            _GetDatasetNamesOfLastRevision = New System.Collections.ArrayList

            For Each DocFilename As Object In ItemIDArray
                _GetDatasetNamesOfLastRevision.Add(DocFilename.ToString.ToLower)
            Next

        Catch ex As System.Exception
            _GetDatasetNamesOfLastRevision = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Formats a zero-based count. "A" gives letters: 3 → "D", 26 → "AA", 27 → "AB". "NN" pads to
    ''' two digits (5 → "05"), "1NN" adds one first (5 → "06"), and anything else prints plain
    ''' digits (12 → "12").
    ''' </summary>
    <Obsolete("Use new methods")>
    Private Function GenRevId(RevCount As Integer, RevFormat As String) As String
        GenRevId = ""
        Select Case RevFormat
            Case "A"
                If RevCount < 26 Then
                    GenRevId = Chr(65 + RevCount).ToString()
                Else
                    GenRevId = Chr(65 + (RevCount \ 26) - 1).ToString & Chr(65 + (RevCount Mod 26)).ToString
                End If
            Case "NN"
                GenRevId = Format(RevCount, "00")
            Case "1NN"
                GenRevId = Format(RevCount + 1, "00")
            Case Else
                GenRevId = Format(RevCount, "#0")
        End Select
    End Function


    ''' <summary>
    ''' Produces successive revision IDs from a pattern of one or two dot-separated parts. Set
    ''' Pattern, read Revision, then call NextRev to advance. With two parts, the second part drives
    ''' the fast counter 1 and the first part becomes counter 2, which advances each time counter 1
    ''' wraps.
    ''' </summary>
    Public Class RevNumbers
        Private _Pattern As String

        'Patterns have a minimum of one revision number
        'They may also have an optional second number
        'Patterns are always separated by a dot character: "."
        'Each number set will be of the form 
        'N     or NN (optionally preceded by 1) to represent a max int of 9 or 99
        'A     or AA to represent A..Z or AA..ZZ
        Private _Counter1 As Integer
        Private _RevPattern1 As String = "0"
        Private _RevPattern1Start As Integer = 0 'Does the counter start at 0 or 1

        Private _UseSecondCounter As Boolean
        Private _Counter2 As Integer
        Private _RevPattern2 As String = ""
        Private _RevPattern2Start As Integer = 0 'Does the counter start at 0 or 1

        Public Property Pattern() As String
            Get
                Return CStr(_Pattern)
            End Get

            Set(ByVal value As String)
                ' Setting the pattern restarts the sequence at its first revision. Init splits
                ' _Pattern, so Pattern must be set before Init is called.
                _Pattern = value
                Init()
            End Set
        End Property

        Private _RevPatternSep As String = ""
        Public Property RevPatternSep As String
            Get
                Return _RevPatternSep
            End Get
            Set(value As String)
                _RevPatternSep = value
            End Set
        End Property

        ''' <summary>
        ''' Renders counter 2, then the separator, then counter 1. For example, pattern "A.N" with
        ''' separator "-" starts at "A-0".
        ''' </summary>
        Public ReadOnly Property Revision As String
            Get
                Dim RetVal As String = ""

                If _UseSecondCounter Then
                    Select Case _RevPattern2
                        Case "A"
                            RetVal &= Chr(65 + _Counter2).ToString()
                        Case "AA"
                            'First increment goes from 0 to 25
                            'thereafter from 26 to 701
                            If _Counter2 < 26 Then
                                RetVal &= Chr(65 + _Counter2).ToString()
                            Else
                                RetVal &= Chr(65 + (_Counter2 \ 26) - 1).ToString & Chr(65 + (_Counter2 Mod 26)).ToString
                            End If
                        Case Else 'format for 0 or 00
                            RetVal &= Format(_Counter2, _RevPattern2)
                    End Select
                    RetVal &= _RevPatternSep
                End If

                Select Case _RevPattern1
                    Case "A"
                        RetVal &= Chr(65 + _Counter1).ToString()
                    Case "AA"
                        'First increment goes from 0 to 25
                        'thereafter from 26 to 701
                        If _Counter1 < 26 Then
                            RetVal &= Chr(65 + _Counter1).ToString()
                        Else
                            ' Two letters: 26 → "AA", 27 → "AB", 701 → "ZZ".
                            RetVal &= Chr(65 + (_Counter1 \ 26) - 1).ToString & Chr(65 + (_Counter1 Mod 26)).ToString
                        End If
                    Case Else 'format for 0 or 00
                        ' Numeric patterns are .NET format strings, e.g. 7 with "00" gives "07".
                        RetVal &= Format(_Counter1, _RevPattern1)
                End Select


                Return RetVal

            End Get
        End Property


        ''' <summary>
        ''' Translates pattern parts into format codes and start values. "N" and "NN" start at 0,
        ''' "1N" and "1NN" start at 1, and an unrecognized first part behaves like "1N". Three or
        ''' more parts fail the two-part test, so only the first part is used.
        ''' </summary>
        Public Sub Init()
            Dim RevPatterns() As String

            _UseSecondCounter = False 'Assume false until we detect 2 


            RevPatterns = _Pattern.Split(".")


            'At a minimum we have one revision "NN" 

            If RevPatterns.Count >= 1 Then

                _RevPattern1Start = 0  'starting value of zero or one
                Select Case RevPatterns(0)
                'Only allow 1 formatting characters: N or A 
                '0 or 1 can preceed formatting character to indicate starting number
                    Case "A"
                        _RevPattern1 = "A"
                    Case "AA"
                        _RevPattern1 = "AA"
                    Case "NN"
                        _RevPattern1 = "00"
                    Case "N"
                        _RevPattern1 = "0"

                    Case "1NN"
                        _RevPattern1 = "00"
                        _RevPattern1Start = 1
                    Case "1N"
                        _RevPattern1 = "0"
                        _RevPattern1Start = 1
                    Case Else
                        _RevPattern1 = "0"
                        _RevPattern1Start = 1
                End Select

                _Counter1 = _RevPattern1Start

                'There is support for one more branch of increment
                If RevPatterns.Count = 2 Then
                    ' The first part's settings move to counter 2, freeing the counter 1 slot to
                    ' be refilled from the second part.
                    _RevPattern2Start = _RevPattern1Start
                    _RevPattern2 = _RevPattern1
                    _Counter2 = _Counter1
                    _UseSecondCounter = True


                    _RevPattern1Start = 0 'The 2nd Counter starts at 0 even if the first doesn't
                    Select Case RevPatterns(1)
                    'Only allow 1 formatting characters: N or A 
                    '0 or 1 can preceed formatting character to indicate starting number
                        Case "A"
                            _RevPattern1 = "A"
                        Case "AA"
                            _RevPattern1 = "AA"
                        Case "NN"
                            _RevPattern1 = "00"
                        Case "N"
                            _RevPattern1 = "0"

                        Case "1NN"
                            _RevPattern1 = "00"
                            _RevPattern1Start = 1
                        Case "1N"
                            _RevPattern1 = "0"
                            _RevPattern1Start = 1
                        Case Else
                            ' An unrecognized second part drops counter 2. Counter 1 keeps the
                            ' first part's format but starts at 0, e.g. "1N.X" counts 0, 1, 2 and
                            ' so on.
                            _UseSecondCounter = False
                    End Select

                    _Counter1 = _RevPattern1Start


                End If
            Else
                _RevPattern1 = "0"
                _Counter1 = 1
                _RevPattern1Start = 1
                _UseSecondCounter = False
            End If


        End Sub


        ''' <summary>
        ''' Advances counter 1. Past its maximum (9, 99, 25 or 701) it wraps to its start and
        ''' carries into counter 2, or throws OverflowException when there is no counter 2; e.g.
        ''' with "A.N", A.9 becomes B.0.
        ''' </summary>
        Public Sub NextRev()
            _Counter1 += 1

            Select Case _RevPattern1
                Case "0"
                    If _Counter1 > 9 Then
                        If _UseSecondCounter Then
                            _Counter1 = _RevPattern1Start
                            _Counter2 += 1
                        Else
                            Throw New OverflowException
                        End If
                    End If

                Case "00"
                    If _Counter1 > 99 Then
                        If _UseSecondCounter Then
                            _Counter1 = _RevPattern1Start
                            _Counter2 += 1
                        Else
                            Throw New OverflowException
                        End If
                    End If
                Case "A"
                    If _Counter1 > 25 Then
                        If _UseSecondCounter Then
                            _Counter1 = _RevPattern1Start
                            _Counter2 += 1
                        Else
                            ' Letter counters are clamped to their last letter before throwing, so
                            ' Revision still renders a letter afterwards.
                            _Counter1 = 25
                            Throw New OverflowException
                        End If
                    End If
                Case "AA"
                    If _Counter1 > 701 Then
                        If _UseSecondCounter Then
                            _Counter1 = _RevPattern1Start
                            _Counter2 += 1
                        Else
                            _Counter1 = 701
                            Throw New OverflowException
                        End If
                    End If
            End Select

            ' Counter 2 has no further counter to carry into, so exceeding its range throws.
            If _UseSecondCounter Then
                Select Case _RevPattern2
                    Case "0"
                        If _Counter2 > 9 Then Throw New OverflowException
                    Case "00"
                        If _Counter2 > 99 Then Throw New OverflowException
                    Case "A"
                        If _Counter2 > 25 Then
                            _Counter2 = 25
                            Throw New OverflowException
                        End If
                    Case "AA"
                        If _Counter2 >= 701 Then
                            _Counter2 = 701
                            Throw New OverflowException
                        End If
                End Select
            End If

        End Sub

    End Class


    ''' <summary>
    ''' Reads the side-car metadata XML stored next to a document into read-only properties. The
    ''' file name is the document path plus a dot plus the extension, which is shared by all
    ''' instances and set through SEVersion.
    ''' </summary>
    Public Class IxfInfo
        ''' <summary>
        ''' Hidden so that every instance is built from a file.
        ''' </summary>
        Private Sub New()
        End Sub
        Public Sub New(ByVal FileName As String)
            ReadInfo(FileName)
        End Sub

        Private _ItemID As String
        Private _ItemName As String

        Private _ItemType As String
        Private _ItemTypeDisplayName As String


        Private _ItemDesc As String

        Private _RevisionID As String
        Private _RevisionObjStr As String

        Private _RevisionType As String
        Private _RevisionDesc As String

        Private _RevisionReleaseStatus As System.Collections.Generic.List(Of String)

        Private _DSName As String
        Private _DSDesc As String
        Private _FileTCDateSeconds As Integer


        ''' <summary>
        ''' Stays Nothing until SEVersion is set. ReadInfo then cannot find the file, and every
        ''' property is left unset.
        ''' </summary>
        Private Shared _IXFFileExt As String
        Public Shared Property IXFFileExt() As String
            Get
                Return _IXFFileExt
            End Get
            Set(ByVal value As String)
                ' Stored without its leading dot because ReadInfo adds one, e.g. ".XML" becomes
                ' "XML".
                If value.StartsWith(".") Then
                    _IXFFileExt = value.Substring(1)
                Else
                    _IXFFileExt = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' ReadInfo does not fill this; it holds whatever a caller assigns.
        ''' </summary>
        Private _IXFFileFullName As String
        Public Property IXFFileFullName() As String
            Get
                Return _IXFFileFullName
            End Get
            Set(ByVal value As String)
                _IXFFileFullName = value
            End Set
        End Property

        Public ReadOnly Property ItemID() As String
            Get
                Return _ItemID
            End Get
        End Property
        Public ReadOnly Property ItemName() As String

            Get
                Return _ItemName
            End Get
        End Property
        Public ReadOnly Property ItemType() As String
            Get
                Return _ItemType
            End Get
        End Property
        Public ReadOnly Property ItemTypeDisplayName() As String
            Get
                Return _ItemTypeDisplayName
            End Get
        End Property
        Public ReadOnly Property ItemDescription() As String
            Get
                Return _ItemDesc
            End Get
        End Property

        Public ReadOnly Property RevisionID() As String
            Get
                Return _RevisionID
            End Get
        End Property

        Public ReadOnly Property RevisionObjString() As String
            Get
                Return _RevisionObjStr
            End Get
        End Property
        Public ReadOnly Property RevisionType() As String
            Get
                Return _RevisionType
            End Get
        End Property
        Public ReadOnly Property RevisionDescription() As String
            Get
                Return _RevisionDesc
            End Get
        End Property
        Public ReadOnly Property RevisionStatusList() As List(Of String)
            Get
                Return _RevisionReleaseStatus
            End Get
        End Property

        Public ReadOnly Property RevisionStatus() As String
            Get
                Dim StatusList As String = ""
                ' ReadInfo stores exactly one entry, so the result is that entry's text, which may
                ' be empty.
                If _RevisionReleaseStatus.Count > 0 Then
                    StatusList = _RevisionReleaseStatus(0)
                    If _RevisionReleaseStatus.Count > 1 Then
                        For i As Integer = 1 To _RevisionReleaseStatus.Count - 1
                            StatusList = ";" & _RevisionReleaseStatus(i)
                        Next
                    End If
                End If
                Return StatusList
            End Get
        End Property


        Public ReadOnly Property DSName() As String
            Get
                Return _DSName
            End Get
        End Property
        Public ReadOnly Property DSDescription() As String
            Get
                Return _DSDesc
            End Get
        End Property
        ''' <summary>
        ''' Zero when the TCTime attribute is missing or is not an integer.
        ''' </summary>
        Public ReadOnly Property FileTCDateSeconds() As Integer
            Get
                Return _FileTCDateSeconds
            End Get
        End Property

        Private _CheckedOut As Boolean = False
        Public ReadOnly Property CheckedOut() As Boolean
            Get
                Return _CheckedOut
            End Get
        End Property

        Private _checkedOutOther As Boolean = False
        Public ReadOnly Property CheckedOutOther() As Boolean
            Get
                Return _checkedOutOther
            End Get
        End Property

        Private _CheckedOutUser As String = ""
        Public ReadOnly Property CheckedOutByUser() As String
            Get
                Return _CheckedOutUser
            End Get
        End Property

        ''' <summary>
        ''' Every failure is swallowed, so a missing or malformed file leaves the remaining
        ''' properties at their defaults: Nothing for strings and RevisionStatusList, False for the
        ''' flags. Required nodes are read in order, and the first absent one stops the rest from
        ''' being read.
        ''' </summary>
        Private Sub ReadInfo(ByVal SEFile As String)
            Dim xmlDoc As New Xml.XmlDocument
            xmlDoc.XmlResolver = Nothing
            Try
                ' For example, C:\Cache\a.par with extension XML loads C:\Cache\a.par.XML.
                xmlDoc.Load(SEFile & "." & _IXFFileExt)
                Dim xmlRoot As Xml.XmlNode = xmlDoc.DocumentElement
                If xmlRoot.Name = "ixfInfo" Then
                    Dim xmlImanInfo As Xml.XmlElement = CType(xmlRoot.SelectSingleNode("FileInfo/ImanInfo"), Xml.XmlElement)
                    Try
                        ' Read in its own Try, so a missing TCTime leaves 0 without losing the
                        ' fields read after it.
                        _FileTCDateSeconds = CInt(xmlRoot.SelectSingleNode("FileInfo/FileSpec").Attributes("TCTime").Value)
                    Catch ex As System.Exception
                    End Try

                    _ItemID = xmlImanInfo.SelectSingleNode("ItemID").InnerText
                    _ItemName = xmlImanInfo.SelectSingleNode("ItemName").InnerText
                    _ItemDesc = xmlImanInfo.SelectSingleNode("ItemDesc").InnerText
                    _ItemType = xmlImanInfo.SelectSingleNode("ItemType").InnerText
                    Try
                        _ItemTypeDisplayName = xmlImanInfo.SelectSingleNode("ItemTypeDisplayName").InnerText
                    Catch ex As System.Exception  'ItemTypeDisplayName is only included from ixf v1.0.1.2
                        _ItemTypeDisplayName = ""
                    End Try
                    _RevisionID = xmlImanInfo.SelectSingleNode("RevID").InnerText
                    _RevisionDesc = xmlImanInfo.SelectSingleNode("ItemRevDesc").InnerText
                    _RevisionType = xmlImanInfo.SelectSingleNode("RevType").InnerText
                    _RevisionObjStr = xmlImanInfo.SelectSingleNode("ItemRevObjectString").InnerText


                    ' Whenever this point is reached, the list holds exactly one entry: the first
                    ' ReleaseStatus text, or an empty string when the list node or its child is
                    ' missing.
                    _RevisionReleaseStatus = New Generic.List(Of String)
                    Try
                        Dim rs As Xml.XmlNode = xmlImanInfo.SelectSingleNode("ItemRevReleaseStatusList")
                        If rs IsNot Nothing Then
                            _RevisionReleaseStatus.Add(rs.SelectSingleNode("ReleaseStatus").InnerText)
                        Else
                            _RevisionReleaseStatus.Add("")
                        End If
                    Catch ex As Exception
                        _RevisionReleaseStatus.Add("")
                    End Try

                    _DSName = xmlImanInfo.SelectSingleNode("DSName").InnerText   'value is same as FileBaseName if ixf version is < 1.0.1.2
                    _DSDesc = xmlImanInfo.SelectSingleNode("DSDesc").InnerText
                    Try
                        Dim ChkOutInfo As Xml.XmlNode = xmlRoot.SelectSingleNode("FileInfo/CheckedOutInConnection")
                        If ChkOutInfo IsNot Nothing Then
                            Dim InmanInfoChkOut As String = ChkOutInfo.InnerText

                            ' Values other than "yes" or "no" leave both flags False. A missing
                            ' User attribute throws after the flags are set, so the flags are kept
                            ' and the user stays empty.
                            _CheckedOut = (InmanInfoChkOut = "yes")
                            _checkedOutOther = (InmanInfoChkOut = "no")
                            'Hopefully ix file tool is liniant if multiple checkout is allowed
                            _CheckedOutUser = ChkOutInfo.Attributes.GetNamedItem("User").Value
                        End If

                    Catch ex As Exception
                    End Try
                End If

            Catch ex As System.Exception
            End Try

        End Sub

        'Convert TC security seconds into  int seconds, then conver seconds to date
        Private Function SecondsToDate(ByVal tcSeconds As Integer) As Date
            ' The literal has no time zone kind, so ToLocalTime treats it as UTC. For example,
            ' 86400 seconds gives one day after the epoch, shifted to local time.
            Dim myDate As Date = #1/1/1970#
            Dim ts As TimeSpan = TimeSpan.FromSeconds(tcSeconds)
            myDate = myDate + ts
            Return myDate.ToLocalTime()
        End Function


    End Class


End Module
