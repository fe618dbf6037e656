' Walks a Solid Edge assembly depth first, first through the top document's occurrences and then
' recursively through sub-occurrences, and records each distinct referenced file in a dictionary
' keyed by its lowercased full path. StartTraverse resets all results and statistics.
' TraverseOccurrences and TraverseSubOccurrenceList then handle each element the same way: decide
' whether to process it, build its document and node info, run pre-branch or leaf delegates,
' update counts and the node tree, recurse into subassemblies, and run post-branch delegates.
' Callers register delegates first, then call GetAssemblyNodes or TraverseAssembly, and read the
' result properties afterwards. Delegate results are merged by severity, and an abort unwinds
' every level.
Imports DrawingFinder.PropertiesModule
Imports VALRETIA.Framework.DftMgr

Namespace SolidEdge.Model
Friend Class SEAssemblyParser

  ''' <summary>
  ''' Order matters because the traversal compares these values with &lt; and &gt;: ContinueParse
  ''' must stay lowest and AbortParse highest, and SkipElement stops counting and recursion for one
  ''' element only.
  ''' </summary>
  Enum EAsmParserDelegateResult
    ContinueParse
    SkipElement
    AbortParse
  End Enum

  ''' <summary>
  ''' Called with the node info of the element and whether its file is met for the first time in
  ''' this run.
  ''' </summary>
  Public Delegate Function OccInfoActionDel(OccInfo As OccurrenceNodeInfo, FirstTime As Boolean) As EAsmParserDelegateResult
  ''' <summary>
  ''' Also receives the live element. At the top level OccObj is set and SubOccObj is Nothing, and
  ''' deeper down it is the reverse; ReleaseCOM is called on the element once it has been handled.
  ''' </summary>
  Public Delegate Function OccActionDel(OccInfo As OccurrenceNodeInfo, OccObj As SolidEdgeAssembly_VALRETIA.Occurrence, SubOccObj As SolidEdgeAssembly_VALRETIA.SubOccurrence, FirstTime As Boolean) As EAsmParserDelegateResult


  ''' <summary>
  ''' Result of the last StartTraverse, reset to ContinueParse at its start.
  ''' </summary>
  Private _TraverseResult As EAsmParserDelegateResult = EAsmParserDelegateResult.ContinueParse
  ''' <summary>
  ''' Cleared when a subassembly is met at ParserOptions.MaxLevel and its children are therefore not
  ''' read.
  ''' </summary>
  Private _AllLevelsParsed As Boolean = False

  Private _TopDocInfo As OccurrenceDocumentInfo
  Private _TopNode As OccurrenceNodeInfo
  ''' <summary>
  ''' Keyed by the lowercased full file name, so paths differing only in case share one entry. Apart
  ''' from the top document, only valid documents that passed the BOM check are stored.
  ''' </summary>
  Private _DocumentInfoDict As New Dictionary(Of String, OccurrenceDocumentInfo)
  ''' <summary>
  ''' Filled only in the two unique-assembly parse modes, in top-down or bottom-up order, and kept
  ''' in step with _UniqueAsmNodes.
  ''' </summary>
  Private _UniqueAsmFileNames As New List(Of String)
  Private _UniqueAsmNodes As New List(Of OccurrenceNodeInfo)


  Public ReadOnly Property TraverseResult As EAsmParserDelegateResult
    Get
      Return _TraverseResult
    End Get
  End Property

  Public ReadOnly Property AllLevelsParsed As Boolean
    Get
      Return _AllLevelsParsed
    End Get
  End Property


  Public ReadOnly Property TopDocument As OccurrenceDocumentInfo
    Get
      Return _TopDocInfo
    End Get
  End Property

  Public ReadOnly Property TopNode As OccurrenceNodeInfo
    Get
      Return _TopNode
    End Get
  End Property

  Public ReadOnly Property DocumentInfos As Dictionary(Of String, OccurrenceDocumentInfo)
    Get
      Return _DocumentInfoDict
    End Get
  End Property
  Public ReadOnly Property UniqueAsmFileNames As List(Of String)
    Get
      Return _UniqueAsmFileNames
    End Get
  End Property
  Public ReadOnly Property UniqueAsmNodes As List(Of OccurrenceNodeInfo)
    Get
      Return _UniqueAsmNodes
    End Get
  End Property

  'Options the parser can/should adhere to
  Protected _AssemblyParserOptions As New AssemblyParserOptions
  ''' <summary>
  ''' The same options object persists across runs, so a ParseMode set by GetAssemblyNodes stays in
  ''' effect for a later TraverseAssembly call.
  ''' </summary>
  Public ReadOnly Property ParserOptions As AssemblyParserOptions
    Get
      Return _AssemblyParserOptions
    End Get
  End Property
  ''' <summary>
  ''' Copied in at the start of each run. When False, repeat occurrences of a file are not processed
  ''' and the node tree is not built.
  ''' </summary>
  Private DoVisitAllOccurrences As Boolean
  ''' <summary>
  ''' When True, elements excluded from the BOM (or from reports, for sub-occurrences) are neither
  ''' stored in the dictionary nor added as children.
  ''' </summary>
  Private DoBOMExclusions As Boolean


  'Result properties
  Private _AsmUniqueOccCount As Integer = 0
  Public ReadOnly Property AsmUniqueOccCount As Integer
    Get
      Return _AsmUniqueOccCount
    End Get
  End Property
  Private _LeafUniqueOccCount As Integer = 0
  Public ReadOnly Property LeafUniqueOccCount As Integer
    Get
      Return _LeafUniqueOccCount
    End Get
  End Property


  Private _AsmTotalOccCount As Integer = 0
  ''' <summary>
  ''' Set to -1 at the start of a run that does not visit every node, meaning no total was counted.
  ''' </summary>
  Public ReadOnly Property AsmTotalOccCount As Integer
    Get
      Return _AsmTotalOccCount
    End Get
  End Property
  Private _LeafTotalOccCount As Integer = 0
  Public ReadOnly Property LeafTotalOccCount As Integer
    Get
      Return _LeafTotalOccCount
    End Get
  End Property


  ''' <summary>
  ''' Deepest level entered; direct children of the top document are level 1.
  ''' </summary>
  Private _MaxLevelCount As Integer = 0
  Public ReadOnly Property MaximalLevelCount As Integer
    Get
      Return _MaxLevelCount
    End Get
  End Property


  ''' <summary>
  ''' Each list is called in order of registration, and for the same event the info-based list runs
  ''' before the object-based one.
  ''' </summary>
  Private _LeafDelegates As New List(Of OccInfoActionDel)
  Private _PreBranchDelegates As New List(Of OccInfoActionDel)
  Private _PostBranchDelegates As New List(Of OccInfoActionDel)

  Private _LeafOccDelegates As New List(Of OccActionDel)
  Private _PreBranchOccDelegates As New List(Of OccActionDel)
  Private _PostBranchOccDelegates As New List(Of OccActionDel)



  ''' <summary>
  ''' Runs a light pass that only gathers unique assemblies top down. Document collection,
  ''' per-occurrence visiting, BOM exclusions and overrides are switched off, partly through shared
  ''' settings on the info classes that apply beyond this parser. Returns True only when the
  ''' traversal ended with ContinueParse.
  ''' </summary>
  Public Function GetAssemblyNodes(TopAsmDoc As SolidEdgeAssembly_VALRETIA.AssemblyDocument) As Boolean

    'Set options so that AssemblyParser only tracks enough to build a list of Assemblies whose thumbnails
    'may be needed, (assuming the user wants to run thumbnails.
    ParserOptions.ParseMode = AssemblyParserOptions.EParseMode.ParseUniqueAssembliesTopDown
    OccurrenceDocumentInfo.CollectSEOccDocuments = False
    DoVisitAllOccurrences = False
    DoBOMExclusions = False
    OccurrenceNodeInfo.ModeAllowOverrides = False

    Dim Res = StartTraverse(TopAsmDoc)
    Return (Res = EAsmParserDelegateResult.ContinueParse)

  End Function

  ''' <summary>
  ''' Runs a full pass with the settings taken from ParserOptions, copying them into this parser's
  ''' fields and into the shared flags of the info classes before the walk starts.
  ''' </summary>
  Public Function TraverseAssembly(TopAsmDoc As SolidEdgeAssembly_VALRETIA.AssemblyDocument) As Boolean

    OccurrenceDocumentInfo.CollectSEOccDocuments = ParserOptions.GetSEOccDocuments
    DoVisitAllOccurrences = ParserOptions.VisitEachNode
    DoBOMExclusions = ParserOptions.EnableBomExclusions
    OccurrenceNodeInfo.ModeAllowOverrides = ParserOptions.AllowOccurrenceOverrides
    OccurrenceNodeInfo.ModeEnablePositionNumbers = ParserOptions.EnablePositionNumbers

    Dim Res = StartTraverse(TopAsmDoc)
    Return (Res = EAsmParserDelegateResult.ContinueParse)

  End Function

  ''' <summary>
  ''' Delegates are kept across runs until this is called.
  ''' </summary>
  Public Sub ClearAllDelegates()
    _LeafDelegates.Clear()
    _PreBranchDelegates.Clear()
    _PostBranchDelegates.Clear()

    _LeafOccDelegates.Clear()
    _PreBranchOccDelegates.Clear()
    _PostBranchOccDelegates.Clear()
  End Sub

  Public Sub AddLeafDelegate(op As OccInfoActionDel)
    _LeafDelegates.Add(op)
  End Sub
  Public Sub AddPreBranchDelegate(op As OccInfoActionDel)
    _PreBranchDelegates.Add(op)
  End Sub
  Public Sub AddPostBranchDelegate(op As OccInfoActionDel)
    _PostBranchDelegates.Add(op)
  End Sub

  Public Sub AddLeafObjDelegate(op As OccActionDel)
    _LeafOccDelegates.Add(op)
  End Sub
  Public Sub AddPreBranchObjDelegate(op As OccActionDel)
    _PreBranchOccDelegates.Add(op)
  End Sub
  Public Sub AddPostBranchObjDelegate(op As OccActionDel)
    _PostBranchOccDelegates.Add(op)
  End Sub


  ''' <summary>
  ''' Totals are only meaningful when every node is visited, hence -1 otherwise; unique counts and
  ''' the maximum level are always recomputed.
  ''' </summary>
  Private Sub ResetStatistics(VisitEachNode As Boolean)

    'Call the documents reset first in case VisitAllOccurrences, so that the TotalOccCount value 
    '  from the previous assembly doesn't get copied.
    If _TopDocInfo IsNot Nothing Then _TopDocInfo.ResetStatistics

    _AsmUniqueOccCount = 0
    _LeafUniqueOccCount = 0

    If VisitEachNode Then
      _AsmTotalOccCount = 0
      _LeafTotalOccCount = 0
    Else
      _AsmTotalOccCount = -1
      _LeafTotalOccCount = -1
    End If

    _MaxLevelCount = 0

  End Sub

  ''' <summary>
  ''' With a Nothing document all results stay empty and ContinueParse is returned, so
  ''' GetAssemblyNodes and TraverseAssembly report success.
  ''' </summary>
  Private Function StartTraverse(TopAsmDoc As SolidEdgeAssembly_VALRETIA.AssemblyDocument) As EAsmParserDelegateResult

    Dim Level = 0

    _TraverseResult = EAsmParserDelegateResult.ContinueParse
    _AllLevelsParsed = True

    ResetStatistics(DoVisitAllOccurrences)

    _TopDocInfo = Nothing
    _TopNode = Nothing
    _DocumentInfoDict.Clear()
    _UniqueAsmFileNames.Clear()
    _UniqueAsmNodes.Clear()

    If TopAsmDoc IsNot Nothing Then

      _TopDocInfo = New OccurrenceDocumentInfo(TopAsmDoc)
      ' The top document is entered first, so an occurrence of the top file deeper down is not
      ' treated as a first visit.
      _DocumentInfoDict.Add(_TopDocInfo.FullFileName.ToLower, _TopDocInfo)
      ' The top node sits at level 0, and its occurrences are counted from level 1.
      _TopNode = New OccurrenceNodeInfo(_TopDocInfo, 0, "")

      Dim Occs As SolidEdgeAssembly_VALRETIA.Occurrences = TopAsmDoc.Occurrences

      ' Top-down mode lists the top assembly before any child, while bottom-up mode appends it
      ' after the walk so it comes last.
      If ParserOptions.ParseMode = AssemblyParserOptions.EParseMode.ParseUniqueAssembliesTopDown Then
        _UniqueAsmNodes.Add(_TopNode)
        _UniqueAsmFileNames.Add(_TopDocInfo.FullFileName.ToLower)
      End If

      ' Level is passed by value, so each recursive call adds 1 to its own copy only.
      _TraverseResult = TraverseOccurrences(Occs, Level, _TopNode, _TopDocInfo)

      If ParserOptions.ParseMode = AssemblyParserOptions.EParseMode.ParseUniqueAssembliesBottomUp Then
        _UniqueAsmNodes.Add(_TopNode)
        _UniqueAsmFileNames.Add(_TopDocInfo.FullFileName.ToLower)
      End If

      ReleaseCOM(Occs)

    End If

    Return _TraverseResult

  End Function



  ''' <summary>
  ''' Returns the result of the last element handled, or ContinueParse for an empty collection, so a
  ''' SkipElement on the final element also reaches the caller. An AbortParse ends the loop at once.
  ''' </summary>
  Private Function TraverseOccurrences(ThisOccurrences As SolidEdgeAssembly_VALRETIA.Occurrences, Level As Integer, ParentInfo As OccurrenceNodeInfo, ParentDoc As OccurrenceDocumentInfo) As EAsmParserDelegateResult

    Dim ProcessNode As Boolean
    Dim FirstVisit As Boolean = False
    Dim NewFilePath As String

    Dim MyDocInfo As OccurrenceDocumentInfo = Nothing
    Dim MyInfo As OccurrenceNodeInfo = Nothing

    Dim Res As EAsmParserDelegateResult

    'Track current level length
    Level += 1
    ' Children of this collection sit one level below the caller's level.
    UpdateMaxLevel(Level)

    For Each ThisOcc As SolidEdgeAssembly_VALRETIA.Occurrence In ThisOccurrences

      Res = EAsmParserDelegateResult.ContinueParse

      ' Lowercased to match the dictionary keys.
      NewFilePath = OccurrenceDocumentInfo.GetFullFileName(ThisOcc).ToLower

      'Each document in the SE assembly is coved only once, only track the 'first'
      '  occurrence of the different documents.
      ProcessNode = DoVisitAllOccurrences
      ' Checked before AddToDocumentDictionary can add the file, so it tells whether this element
      ' is the file's first appearance in the run.
      FirstVisit = Not _DocumentInfoDict.ContainsKey(NewFilePath)
      If ProcessNode = False Then ProcessNode = FirstVisit 'If post/pre branch/leaf delegates need to be executed!

      Dim IsNewNode As Boolean = False

      If ThisOcc.Subassembly Then

        ' IsNewNode is set here to whether the element passes the BOM check. When ProcessNode is
        ' False, IsNewNode stays False and the element is skipped entirely.
        If ProcessNode Then MyDocInfo = AddToDocumentDictionary(ThisOcc, Level, ParentDoc, IsNewNode)
        If ProcessNode Then MyInfo = New OccurrenceNodeInfo(ThisOcc, MyDocInfo, Level, ParentInfo)

        'Call delegates only for first pass.
        If ProcessNode And IsNewNode Then DoPreBranch(ThisOcc, Nothing, MyInfo, FirstVisit, Res)

        ' A SkipElement or AbortParse from the pre-branch delegates keeps the element out of
        ' counts, the node tree and recursion.
        If Res > EAsmParserDelegateResult.ContinueParse Then IsNewNode = False

        If IsNewNode Then
          IncrementTotalCount(ThisOcc, DoVisitAllOccurrences)
          IncrementAssemblyNodeCount(MyDocInfo, FirstVisit, DoVisitAllOccurrences)
          AddToParentNodeChildren(ParentInfo, MyInfo)
          IncrementQuantityCount(MyDocInfo, MyInfo)
        End If

        If ProcessNode And IsNewNode Then
          ' MaxLevel 0 means no limit. With MaxLevel 2, a subassembly at level 1 is opened; one at
          ' level 2 is not, and it clears _AllLevelsParsed, so level 2 is the deepest level
          ' visited.
          If ParserOptions.MaxLevel = 0 Or Level < ParserOptions.MaxLevel Then
            If Res = EAsmParserDelegateResult.ContinueParse Then Res = TraverseSubOccurrences(ThisOcc, Level, MyInfo, MyDocInfo)
          Else
            _AllLevelsParsed = False
          End If
          ' Runs after the children, so post-branch delegates see a finished subtree. An
          ' AbortParse coming back from below suppresses them.
          DoPostBranch(ThisOcc, Nothing, MyInfo, FirstVisit, Res)
        End If

      Else

        ' Parts follow the same steps as subassemblies but never recurse.
        If ProcessNode Then MyDocInfo = AddToDocumentDictionary(ThisOcc, Level, ParentDoc, IsNewNode)
        If ProcessNode Then MyInfo = New OccurrenceNodeInfo(ThisOcc, MyDocInfo, Level, ParentInfo)

        If ProcessNode And IsNewNode Then DoLeaf(ThisOcc, Nothing, MyInfo, FirstVisit, Res)

        If Res > EAsmParserDelegateResult.ContinueParse Then IsNewNode = False

        If IsNewNode Then
          IncrementTotalCount(ThisOcc, DoVisitAllOccurrences)
          IncrementLeafNodeCount(MyDocInfo, FirstVisit, DoVisitAllOccurrences)
          AddToParentNodeChildren(ParentInfo, MyInfo)
          IncrementQuantityCount(MyDocInfo, MyInfo)
        End If

      End If

      ' Released as soon as the element and its subtree are done.
      ReleaseCOM(ThisOcc)

      If Res = EAsmParserDelegateResult.AbortParse Then
        Exit For
      End If

    Next

    Return Res

  End Function

  ''' <summary>
  ''' Reads the children of a top-level subassembly occurrence. When Solid Edge returns no
  ''' SubOccurrences, write access is sought on the document and the read is retried after a 50 ms
  ''' pause; if the result is still Nothing, the whole traversal is aborted.
  ''' </summary>
  Private Function TraverseSubOccurrences(StartOccurrence As SolidEdgeAssembly_VALRETIA.Occurrence, Level As Integer, ParentInfo As OccurrenceNodeInfo, ParentDoc As OccurrenceDocumentInfo) As EAsmParserDelegateResult

    Dim SubOccs As SolidEdgeAssembly_VALRETIA.SubOccurrences = StartOccurrence.SubOccurrences

    If SubOccs Is Nothing Then
      Dim IsReadOnly = False
      StartOccurrence.OccurrenceDocument.SeekWriteAccess(IsReadOnly) 'This will resolve SE internal State not being fully built
      System.Threading.Thread.Sleep(50)                              'Small wait time seems to be neccessary
      SubOccs = StartOccurrence.SubOccurrences
    End If

    If SubOccs IsNot Nothing Then
      Dim ListRes = TraverseSubOccurrenceList(SubOccs, Level, ParentInfo, ParentDoc)
      ReleaseCOM(SubOccs)
      Return ListRes
    Else
      Return EAsmParserDelegateResult.AbortParse
    End If

  End Function

  ''' <summary>
  ''' Same retry for a nested sub-occurrence, with an extra DoIdle call on the application before
  ''' the pause.
  ''' </summary>
  Private Function TraverseSubOccurrences(StartOccurrence As SolidEdgeAssembly_VALRETIA.SubOccurrence, Level As Integer, ParentInfo As OccurrenceNodeInfo, ParentDoc As OccurrenceDocumentInfo) As EAsmParserDelegateResult

    Dim SubOccs As SolidEdgeAssembly_VALRETIA.SubOccurrences = StartOccurrence.SubOccurrences

    If SubOccs Is Nothing Then
      Dim IsReadOnly = False
      StartOccurrence.SubOccurrenceDocument.SeekWriteAccess(IsReadOnly) 'This will resolve SE internal State not being fully built
      StartOccurrence.Application.DoIdle()
      System.Threading.Thread.Sleep(50)                                'Small wait time seems to be neccessary
      SubOccs = StartOccurrence.SubOccurrences
    End If

    If SubOccs IsNot Nothing Then
      Dim ListRes = TraverseSubOccurrenceList(SubOccs, Level, ParentInfo, ParentDoc)
      ReleaseCOM(SubOccs)
      Return ListRes
    Else
      Return EAsmParserDelegateResult.AbortParse
    End If

  End Function


  ''' <summary>
  ''' Mirrors TraverseOccurrences for SubOccurrence elements. The BOM test uses the sub-occurrence's
  ''' own members, and recursion goes through the SubOccurrence overload of TraverseSubOccurrences.
  ''' </summary>
  Private Function TraverseSubOccurrenceList(SubOccs As SolidEdgeAssembly_VALRETIA.SubOccurrences, Level As Integer, ParentInfo As OccurrenceNodeInfo, ParentDoc As OccurrenceDocumentInfo) As EAsmParserDelegateResult

    Dim ProcessNode As Boolean
    Dim FirstVisit As Boolean = False
    Dim NewFilePath As String

    Dim MyDocInfo As OccurrenceDocumentInfo = Nothing
    Dim MyInfo As OccurrenceNodeInfo = Nothing

    Dim Res As EAsmParserDelegateResult

    'Track current level length
    Level += 1
    UpdateMaxLevel(Level)

    For Each ThisSubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence In SubOccs

      Res = EAsmParserDelegateResult.ContinueParse

      NewFilePath = OccurrenceDocumentInfo.GetFullFileName(ThisSubOcc).ToLower

      'Each document in the SE assembly is coved only once, only track the 'first'
      '  occurrence of the different documents.
      ProcessNode = DoVisitAllOccurrences
      FirstVisit = Not _DocumentInfoDict.ContainsKey(NewFilePath)
      If ProcessNode = False Then ProcessNode = FirstVisit

      Dim IsNewNode As Boolean = False

      If ThisSubOcc.Subassembly Then

        If ProcessNode Then MyDocInfo = AddToDocumentDictionary(ThisSubOcc, Level, ParentDoc, IsNewNode)
        If ProcessNode Then MyInfo = New OccurrenceNodeInfo(ThisSubOcc, MyDocInfo, Level, ParentInfo)

        'Call delegates only for first pass.
        If ProcessNode And IsNewNode Then DoPreBranch(Nothing, ThisSubOcc, MyInfo, FirstVisit, Res)

        If Res > EAsmParserDelegateResult.ContinueParse Then IsNewNode = False

        If IsNewNode Then
          ' ThisAsOccurrence lets the Occurrence-based counter read the Subassembly flag.
          IncrementTotalCount(ThisSubOcc.ThisAsOccurrence, DoVisitAllOccurrences)
          IncrementAssemblyNodeCount(MyDocInfo, FirstVisit, DoVisitAllOccurrences)
          AddToParentNodeChildren(ParentInfo, MyInfo)
          IncrementQuantityCount(MyDocInfo, MyInfo)
        End If

        If ProcessNode And IsNewNode Then

          If ParserOptions.MaxLevel = 0 Or Level < ParserOptions.MaxLevel Then
            If Res = EAsmParserDelegateResult.ContinueParse Then Res = TraverseSubOccurrences(ThisSubOcc, Level, MyInfo, MyDocInfo)
          Else
            _AllLevelsParsed = False
          End If

          DoPostBranch(Nothing, ThisSubOcc, MyInfo, FirstVisit, Res)

        End If

      Else

        If ProcessNode Then MyDocInfo = AddToDocumentDictionary(ThisSubOcc, Level, ParentDoc, IsNewNode)
        If ProcessNode Then MyInfo = New OccurrenceNodeInfo(ThisSubOcc, MyDocInfo, Level, ParentInfo)

        If ProcessNode And IsNewNode Then DoLeaf(Nothing, ThisSubOcc, MyInfo, FirstVisit, Res)

        If Res > EAsmParserDelegateResult.ContinueParse Then IsNewNode = False

        If IsNewNode Then
          IncrementTotalCount(ThisSubOcc.ThisAsOccurrence, DoVisitAllOccurrences)
          IncrementLeafNodeCount(MyDocInfo, FirstVisit, DoVisitAllOccurrences)
          AddToParentNodeChildren(ParentInfo, MyInfo)
          IncrementQuantityCount(MyDocInfo, MyInfo)
        End If

      End If

      ReleaseCOM(ThisSubOcc)

      If Res = EAsmParserDelegateResult.AbortParse Then
        Exit For
      End If

    Next

    Return Res

  End Function

  ''' <summary>
  ''' Returns the document info for the element's file, building a new one on first sight, and
  ''' reports through Process whether the element counts for the BOM. Because VB's Or does not
  ''' short-circuit, IncludeInBom is read even when exclusions are off. For example, with exclusions
  ''' on and IncludeInBom False, Process is False, so the file is neither stored nor added to the
  ''' parent document.
  ''' </summary>
  Private Function AddToDocumentDictionary(ThisOcc As SolidEdgeAssembly_VALRETIA.Occurrence, Level As Integer, Parent As OccurrenceDocumentInfo, ByRef Process As Boolean) As OccurrenceDocumentInfo

    Dim MyDoc As OccurrenceDocumentInfo = Nothing
    Dim FileName As String = OccurrenceDocumentInfo.GetFullFileName(ThisOcc).ToLower

    Process = Not DoBOMExclusions Or ThisOcc.IncludeInBom

    If Not _DocumentInfoDict.ContainsKey(FileName) Then
      MyDoc = New OccurrenceDocumentInfo(ThisOcc, Level)
      ' Invalid or excluded documents are not stored, so a later occurrence of the same file builds
      ' a new info again.
      If MyDoc.IsValid And Process Then _DocumentInfoDict.Add(FileName, MyDoc)
    Else
      MyDoc = _DocumentInfoDict(FileName)
    End If

    ' AddChild is called for each processed occurrence, including repeats of a file already in the
    ' dictionary.
    If MyDoc.IsValid And Process Then Parent.AddChild(MyDoc)

    Return MyDoc

  End Function

  Private Function AddToDocumentDictionary(ThisSubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence, Level As Integer, Parent As OccurrenceDocumentInfo, ByRef Process As Boolean) As OccurrenceDocumentInfo

    Dim MyDoc As OccurrenceDocumentInfo = Nothing
    Dim FileName As String = OccurrenceDocumentInfo.GetFullFileName(ThisSubOcc).ToLower

    ' Sub-occurrences use ExcludeFromReports instead of IncludeInBom for the same test.
    Process = Not DoBOMExclusions Or Not ThisSubOcc.ExcludeFromReports

    If Not _DocumentInfoDict.ContainsKey(FileName) Then
      MyDoc = New OccurrenceDocumentInfo(ThisSubOcc, Level)
      If MyDoc.IsValid And Process Then _DocumentInfoDict.Add(FileName, MyDoc)
    Else
      MyDoc = _DocumentInfoDict(FileName)
    End If

    If MyDoc.IsValid And Process Then Parent.AddChild(MyDoc)

    Return MyDoc

  End Function


  ''' <summary>
  ''' The node tree is only built when every occurrence is visited; otherwise the children lists
  ''' stay empty.
  ''' </summary>
  Private Sub AddToParentNodeChildren(ParentInfo As OccurrenceNodeInfo, ChildInfo As OccurrenceNodeInfo)

    If ParentInfo IsNot Nothing AndAlso DoVisitAllOccurrences Then
      AddNodeChild(ParentInfo, ChildInfo)
    End If

  End Sub

  ''' <summary>
  ''' Children are merged by Key: the first occurrence is stored, and later ones with the same key
  ''' only call AddOccCount and AddQuantity on it. For example, three occurrences of one part under
  ''' a parent give one child, with AddOccCount called twice. Assemblies are also cloned into
  ''' AssemblyChildren once per occurrence, and elements failing the BOM test go to ExcludedChildren
  ''' instead.
  ''' </summary>
  Private Sub AddNodeChild(ParentInfo As OccurrenceNodeInfo, ChildInfo As OccurrenceNodeInfo)

    If OccurrenceNodeInfo.ModeAllowOverrides Then

      If Not DoBOMExclusions Or ChildInfo.IncludeInBom Then

        If ChildInfo.IsAssembly Then ParentInfo.AssemblyChildren.Add(ChildInfo.Clone)

        If ParentInfo.Children.ContainsKey(ChildInfo.Key) Then
          ParentInfo.Children(ChildInfo.Key).AddOccCount()
          ParentInfo.Children(ChildInfo.Key).AddQuantity(ChildInfo)
        Else
          ParentInfo.Children.Add(ChildInfo.Key, ChildInfo)
        End If

      Else
        ParentInfo.ExcludedChildren.Add(ChildInfo)
      End If

    Else

      If Not DoBOMExclusions Or ChildInfo.IncludeInBom Then

        If ChildInfo.IsAssembly Then ParentInfo.AssemblyChildren.Add(ChildInfo.Clone)

        If ParentInfo.Children.ContainsKey(ChildInfo.Key) Then
          ParentInfo.Children(ChildInfo.Key).AddOccCount()
          ParentInfo.Children(ChildInfo.Key).AddQuantity(ChildInfo)
        Else
          ParentInfo.Children.Add(ChildInfo.Key, ChildInfo)
        End If

      Else
        ParentInfo.ExcludedChildren.Add(ChildInfo)
      End If

    End If

  End Sub


  ''' <summary>
  ''' Counts totals only in visit-all mode, where the Subassembly flag picks the assembly or leaf
  ''' total.
  ''' </summary>
  Private Sub IncrementTotalCount(Occ As SolidEdgeAssembly_VALRETIA.Occurrence, VisitEachNode As Boolean)

    If VisitEachNode Then IncrementTotalCount(Occ.Subassembly)

  End Sub

  ''' <summary>
  ''' On a file's first visit, both the unique assembly count and the document's TotalOccCount rise;
  ''' on repeats only TotalOccCount rises, and only in visit-all mode. For example, a subassembly
  ''' used three times with visit-all gives unique 1 and TotalOccCount 3. Without visit-all the
  ''' repeats are never processed, giving 1 and 1.
  ''' </summary>
  Private Sub IncrementAssemblyNodeCount(DocInfo As OccurrenceDocumentInfo, NewNodeFound As Boolean, VisitEachNode As Boolean)

    If DocInfo IsNot Nothing Then

      If NewNodeFound Then
        IncrementUniqueNodeCount(True)
        DocInfo.TotalOccCount += 1
      Else
        If VisitEachNode Then DocInfo.TotalOccCount += 1
      End If

    End If

  End Sub

  ''' <summary>
  ''' Same rule for parts, raising the unique leaf count.
  ''' </summary>
  Private Sub IncrementLeafNodeCount(DocInfo As OccurrenceDocumentInfo, NewNodeFound As Boolean, VisitEachNode As Boolean)

    If DocInfo IsNot Nothing Then

      If NewNodeFound Then
        IncrementUniqueNodeCount(False)
        DocInfo.TotalOccCount += 1
      Else
        If VisitEachNode Then DocInfo.TotalOccCount += 1
      End If

    End If

  End Sub

  ''' <summary>
  ''' Quantities are summed only in visit-all mode and for BOM-included nodes. Non-graphic documents
  ''' add QuantityValue when they carry a quantity and keep the description of the last node seen;
  ''' other documents add QuantityCount.
  ''' </summary>
  Private Sub IncrementQuantityCount(DocInfo As OccurrenceDocumentInfo, NodeInfo As OccurrenceNodeInfo)

    If NodeInfo IsNot Nothing AndAlso DoVisitAllOccurrences AndAlso (Not DoBOMExclusions Or NodeInfo.IncludeInBom) Then
      If DocInfo.IsNonGraphic Then
        If DocInfo.HasNonGraphicQuantity Then DocInfo.TotalQuantityValue += NodeInfo.QuantityValue
        DocInfo.QuantityDescription = NodeInfo.QuantityDescription
      Else
        DocInfo.TotalQuantityCount += NodeInfo.QuantityCount
      End If
    End If

  End Sub


  ''' <summary>
  ''' Public so that delegates or callers can add to the totals during a run.
  ''' </summary>
  Public Sub IncrementTotalCount(IsAssembly As Boolean)
    If IsAssembly Then _AsmTotalOccCount += 1 Else _LeafTotalOccCount += 1
  End Sub

  Public Sub IncrementUniqueNodeCount(IsAssembly As Boolean)
    If IsAssembly Then _AsmUniqueOccCount += 1 Else _LeafUniqueOccCount += 1
  End Sub

  Public Sub UpdateMaxLevel(CurrentLevel As Integer)
    If CurrentLevel > _MaxLevelCount Then _MaxLevelCount = CurrentLevel
  End Sub

  ''' <summary>
  ''' In top-down mode, a subassembly file is appended to the unique lists before its children are
  ''' walked. Delegate results are merged into DelegatesResult by keeping the highest value, and
  ''' only AbortParse stops the remaining delegates, including the whole object-based list. For
  ''' example, results of Skip then Continue leave DelegatesResult at SkipElement.
  ''' </summary>
  Private Sub DoPreBranch(Occ As SolidEdgeAssembly_VALRETIA.Occurrence, SubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence, MyInfo As OccurrenceNodeInfo, NewNodeFound As Boolean, ByRef DelegatesResult As EAsmParserDelegateResult)

    Dim Res = DelegatesResult

    If ParserOptions.ParseMode = AssemblyParserOptions.EParseMode.ParseUniqueAssembliesTopDown And NewNodeFound Then
      _UniqueAsmFileNames.Add(MyInfo.OccurrenceDocumentInfo.FullFileName)
      If MyInfo IsNot Nothing Then _UniqueAsmNodes.Add(MyInfo)
    End If

    If Res < EAsmParserDelegateResult.AbortParse Then
      For Each op In _PreBranchDelegates
        Res = op(MyInfo, NewNodeFound)
        If Res > DelegatesResult Then DelegatesResult = Res
        If Res = EAsmParserDelegateResult.AbortParse Then Exit For
      Next
    End If

    If Res < EAsmParserDelegateResult.AbortParse Then
      For Each op In _PreBranchOccDelegates
        Res = op(MyInfo, Occ, SubOcc, NewNodeFound)
        If Res > DelegatesResult Then DelegatesResult = Res
        If Res = EAsmParserDelegateResult.AbortParse Then Exit For
      Next
    End If

  End Sub

  ''' <summary>
  ''' In bottom-up mode, the subassembly is appended after its children, so nested assemblies come
  ''' before the ones containing them. When the walk below returned AbortParse, no delegates run,
  ''' but the unique lists are still extended.
  ''' </summary>
  Private Sub DoPostBranch(Occ As SolidEdgeAssembly_VALRETIA.Occurrence, SubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence, MyInfo As OccurrenceNodeInfo, NewNodeFound As Boolean, ByRef DelegatesResult As EAsmParserDelegateResult)

    Dim Res = DelegatesResult

    If ParserOptions.ParseMode = AssemblyParserOptions.EParseMode.ParseUniqueAssembliesBottomUp And NewNodeFound Then
      _UniqueAsmFileNames.Add(MyInfo.OccurrenceDocumentInfo.FullFileName)
      If MyInfo IsNot Nothing Then _UniqueAsmNodes.Add(MyInfo)
    End If

    If Res < EAsmParserDelegateResult.AbortParse Then
      For Each op In _PostBranchDelegates
        Res = op(MyInfo, NewNodeFound)
        If Res > DelegatesResult Then DelegatesResult = Res
        If Res = EAsmParserDelegateResult.AbortParse Then Exit For
      Next
    End If

    If Res < EAsmParserDelegateResult.AbortParse Then
      For Each op In _PostBranchOccDelegates
        Res = op(MyInfo, Occ, SubOcc, NewNodeFound)
        If Res > DelegatesResult Then DelegatesResult = Res
        If Res = EAsmParserDelegateResult.AbortParse Then Exit For
      Next
    End If

  End Sub

  ''' <summary>
  ''' Leaves never affect the unique assembly lists. The delegates run only when node info exists,
  ''' with the same result merging as DoPreBranch.
  ''' </summary>
  Private Sub DoLeaf(Occ As SolidEdgeAssembly_VALRETIA.Occurrence, SubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence, MyInfo As OccurrenceNodeInfo, NewNodeFound As Boolean, ByRef DelegatesResult As EAsmParserDelegateResult)

    Dim Res = DelegatesResult

    If MyInfo IsNot Nothing Then

      If Res < EAsmParserDelegateResult.AbortParse Then
        For Each op In _LeafDelegates
          Res = op(MyInfo, NewNodeFound)
          If Res > DelegatesResult Then DelegatesResult = Res
          If Res = EAsmParserDelegateResult.AbortParse Then Exit For
        Next
      End If

      If Res < EAsmParserDelegateResult.AbortParse Then
        For Each op In _LeafOccDelegates
          Res = op(MyInfo, Occ, SubOcc, NewNodeFound)
          If Res > DelegatesResult Then DelegatesResult = Res
          If Res = EAsmParserDelegateResult.AbortParse Then Exit For
        Next
      End If

    End If

  End Sub


End Class

End Namespace
