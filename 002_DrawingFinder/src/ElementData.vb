' Collects information about the active top-level document and, for assemblies, its occurrence
' tree into ElementDict, keyed by each model file's key. It also lists the draft files linked to
' each model and drives show/hide of occurrences through the shared assembly parser.
' SetTopDocument must run first, because it creates ElementDict and TopInfo. ReadAssemblyElements
' then fills the dictionary through parser delegates. GenerateDisplayList and the lookup functions
' read that dictionary back for the list view. ChangeOccurrenceVisibility reuses the same parser
' with different delegates and options, so the two traversals must not overlap.
Imports System.IO
Imports DrawingFinder.SolidEdge.Model
Imports VALRETIA.Operating
Imports VALRETIA.Application

Friend Class ElementData
    ''' <summary>
    ''' Depth limit passed to the parser as MaxLevel, both when reading elements and when changing
    ''' visibility.
    ''' </summary>
    Friend MaximalAsmLevelToRead As Integer
    ''' <summary>
    ''' Passed negated to the model info factory as its activate flag for each occurrence.
    ''' CheckPerformanceLimit sets it to False whenever it is called.
    ''' </summary>
    Friend DoNotActivateOccurences As Boolean = True
    Private _TopDocument As SolidEdgeFramework_VALRETIA.SolidEdgeDocument
    Private _IsAssembly As Boolean
    Private _IsPart As Boolean
    Private _IsSheetmetal As Boolean
    Private _IsInplaceActivated As Boolean = False
    Private _ParsedAssemblyLevels As Integer
    Private _AllLevelsParsed As Boolean

    Friend TopInfo As BaseModelInfo
    ''' <summary>
    ''' Keyed by ModelFile.Key. Add throws on a duplicate key, so each model file may be entered
    ''' only once per fill.
    ''' </summary>
    Friend ElementDict As System.Collections.Generic.Dictionary(Of String, BaseModelInfo)
    Friend StandardElementDisplayName As String = ""
    Friend SEStatusNames As New List(Of String)

    Private MInfoFactory As New ModelInfoFactory()
    Private AsmParser As New SEAssemblyParser()
    ''' <summary>
    ''' Holds the caller's own list object, not a copy. ShowAllParents adds parent keys to it during
    ''' a traversal, so the caller sees those additions.
    ''' </summary>
    Private ShowHideElements As List(Of String)

    Public ReadOnly Property TopDocument() As SolidEdgeFramework_VALRETIA.SolidEdgeDocument
        Get
            Return _TopDocument
        End Get
    End Property

    Public ReadOnly Property TopIsAssembly() As Boolean
        Get
            Return _IsAssembly
        End Get
    End Property

    Public ReadOnly Property TopIsPartDoc() As Boolean
        Get
            Return _IsPart
        End Get
    End Property

    Public ReadOnly Property TopIsSheetMetalDoc() As Boolean
        Get
            Return _IsSheetmetal
        End Get
    End Property

    Public ReadOnly Property DocumentIsInplaceActivated() As Boolean
        Get
            Return _IsInplaceActivated
        End Get
    End Property

    Public ReadOnly Property ParsedAssemblyLevels() As Integer
        Get
            Return _ParsedAssemblyLevels
        End Get
    End Property

    Public ReadOnly Property AllLevelsParsed() As Boolean
        Get
            Return _AllLevelsParsed
        End Get
    End Property

#Region "Event definition"
    Public Event SetProgressMax(ByVal UpperLimit As Integer)
    Public Event IncrementProgress(ByVal Val As Integer)
#End Region

    '** top modelinfo is set 
    '** assembly levels are not parsed
    Friend Sub SetTopDocument(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal SEMainVersion As Integer, ByVal MMode As ModelInfoFactory.EManagedMode)
        ' Each call starts a new dictionary. The type flags are cleared here and then set
        ' for the current document only.
        ElementDict = New Dictionary(Of String, BaseModelInfo)
        ' TryCast yields Nothing when the active document is not a document type. The type checks
        ' below still read SEAppl.ActiveDocument directly.
        _TopDocument = TryCast(SEAppl.ActiveDocument, SolidEdgeFramework_VALRETIA.SolidEdgeDocument)
        _IsInplaceActivated = False
        _IsAssembly = False
        _IsPart = False
        _IsSheetmetal = False
        MInfoFactory.SEMainVersion = SEMainVersion
        MInfoFactory.MgmMode = MMode
        MInfoFactory.SetL10NStrings(StandardElementDisplayName, SEStatusNames)
        If SEAppl.ActiveDocument.Type = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igAssemblyDocument Then
            _IsAssembly = True
            '** Add Info for the actual part and draft info
            Dim DocAsm As SolidEdgeAssembly_VALRETIA.AssemblyDocument = TryCast(SEAppl.ActiveDocument, SolidEdgeAssembly_VALRETIA.AssemblyDocument)
            If DocAsm IsNot Nothing Then
                TopInfo = MInfoFactory.GetModelInfo(DocAsm)
                _IsInplaceActivated = DocAsm.InPlaceActivated
            End If
        Else
            If SEAppl.ActiveDocument.Type = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igPartDocument Then
                _IsPart = True
                ' For parts and sheet metal, the top model is the only element, so it goes into
                ' the dictionary at once and its drafts are looked up here. For assemblies this
                ' happens later in ReadAssemblyElements.
                TopInfo = MInfoFactory.GetModelInfo(TryCast(SEAppl.ActiveDocument, SolidEdgePart_VALRETIA.PartDocument))
                TopInfo.FindDraftDocuments(SEAppl)
                ElementDict.Add(TopInfo.ModelFile.Key, TopInfo)
            ElseIf SEAppl.ActiveDocument.Type = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igSheetMetalDocument Then
                _IsSheetmetal = True
                TopInfo = MInfoFactory.GetModelInfo(TryCast(SEAppl.ActiveDocument, SolidEdgePart_VALRETIA.SheetMetalDocument))
                TopInfo.FindDraftDocuments(SEAppl)
                ElementDict.Add(TopInfo.ModelFile.Key, TopInfo)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the number of dictionary entries, the top assembly included, or 0 when
    ''' SetTopDocument produced no TopInfo. It needs ElementDict from SetTopDocument, because Clear
    ''' is called on it here.
    ''' </summary>
    Friend Function ReadAssemblyElements(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application) As Integer
        ElementDict.Clear()
        If TopInfo IsNot Nothing Then
            ElementDict.Add(TopInfo.ModelFile.Key, TopInfo)
            ' VisitEachNode False together with the FirstTime check in AddToElementDictDelegate
            ' means each model file is only added once.
            AsmParser.ParserOptions.VisitEachNode = False
            AsmParser.ParserOptions.MaxLevel = MaximalAsmLevelToRead
            AsmParser.ClearAllDelegates()
            ' Leaves and branches (before their children) both feed the dictionary, so
            ' sub-assemblies are listed as elements as well as parts.
            AsmParser.AddLeafObjDelegate(New SEAssemblyParser.OccActionDel(AddressOf AddToElementDictDelegate))
            AsmParser.AddPreBranchObjDelegate(New SEAssemblyParser.OccActionDel(AddressOf AddToElementDictDelegate))
            AsmParser.TraverseAssembly(CType(TopDocument, SolidEdgeAssembly_VALRETIA.AssemblyDocument))
            ' Copied from the parser so callers can tell whether MaximalAsmLevelToRead cut off
            ' deeper levels.
            _AllLevelsParsed = AsmParser.AllLevelsParsed
            _ParsedAssemblyLevels = AsmParser.MaximalLevelCount

            ' Draft lookup runs only after the whole tree has been read, once per collected model,
            ' the top model included.
            For Each MInfo As BaseModelInfo In ElementDict.Values
                MInfo.FindDraftDocuments(SEAppl)
            Next
            Return ElementDict.Values.Count
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Builds one row per draft of each model that ModelFilter does not exclude. A model with 3
    ''' drafts yields rows with indices 0, 1 and 2. A model with none still yields one row with
    ''' index 0, so every unfiltered model appears.
    ''' </summary>
    Friend Function GenerateDisplayList() As List(Of DisplayModelInfo)
        Dim ResultList As New List(Of DisplayModelInfo)
        For Each inf As BaseModelInfo In ElementDict.Values
            If Not (ModelFilter.FilterThisElement(inf)) Then
                If inf.DependentFiles.Count > 0 Then
                    For i As Integer = 0 To inf.DependentFiles.Count - 1
                        ResultList.Add(New DisplayModelInfo(inf, i))
                    Next
                Else
                    ResultList.Add(New DisplayModelInfo(inf, 0))
                End If
            End If
        Next
        Return ResultList
    End Function

    ''' <summary>
    ''' Returns True only in Unmanaged or BuildIn mode, with MaxLevelsToRead = 1, an active assembly
    ''' and more than 50 top-level occurrences. Every other path reaches End Function and returns
    ''' the Boolean default False. Any exception while reading the occurrences also leads to False.
    ''' </summary>
    Friend Function CheckPerformanceLimit(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application,
                                          ByVal ManagedMode As ModelInfoFactory.EManagedMode,
                                          ByVal MaxLevelsToRead As Integer
                                          ) As Boolean
        DoNotActivateOccurences = False
        If (ManagedMode = ModelInfoFactory.EManagedMode.Unmanaged) Or (ManagedMode = ModelInfoFactory.EManagedMode.BuildIn) Then
            If MaxLevelsToRead = 1 Then
                'Checks in level 1 only
                If SEAppl.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igAssemblyDocument Then
                    'nur wenn Assy geöffnet
                    Try
                        Dim AsmDoc As SolidEdgeAssembly_VALRETIA.AssemblyDocument = CType(SEAppl.ActiveDocument, SolidEdgeAssembly_VALRETIA.AssemblyDocument)
                        If AsmDoc.Occurrences.Count > 50 Then
                            Return True
                        End If
                    Catch ex As Exception
                        'ignore exception
                    End Try

                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Sums the dependent files of every dictionary entry. Unlike GenerateDisplayList, it applies
    ''' no filter.
    ''' </summary>
    Friend Function GetDraftCount() As Integer
        Dim Count As Integer = 0
        For Each Entry As KeyValuePair(Of String, BaseModelInfo) In ElementDict
            Count += Entry.Value.DependentFiles.Count
        Next
        Return Count
    End Function

    ''' <summary>
    ''' Does nothing for a Nothing or empty tag list, so the tree is left as it is. Otherwise every
    ''' node up to MaximalAsmLevelToRead is shown when its key is in the list and hidden when not.
    ''' </summary>
    Friend Sub ChangeOccurrenceVisibility(ByVal SelectedTags As List(Of String))
        ShowHideElements = SelectedTags
        If ShowHideElements IsNot Nothing AndAlso ShowHideElements.Count > 0 Then
            AsmParser.ClearAllDelegates()
            AsmParser.AddLeafObjDelegate(New SEAssemblyParser.OccActionDel(AddressOf DelShowHide))
            AsmParser.AddPostBranchObjDelegate(New SEAssemblyParser.OccActionDel(AddressOf DelShowHide))
            ' Unlike reading, every node is visited, so each instance of a repeated model gets its
            ' own visibility.
            AsmParser.ParserOptions.VisitEachNode = True
            AsmParser.ParserOptions.MaxLevel = MaximalAsmLevelToRead
            AsmParser.TraverseAssembly(CType(TopDocument, SolidEdgeAssembly_VALRETIA.AssemblyDocument))
        End If
    End Sub

#Region "Retrieve (DependentFile) Info from Model"

    ''' <summary>
    ''' A key missing from the dictionary raises an exception, which is caught, so the result is
    ''' Nothing.
    ''' </summary>
    Friend Function GetModelByDisplayInfo(ByVal ListObject As DisplayModelInfo) As BaseModelInfo
        Dim Info As BaseModelInfo = Nothing
        Try
            Info = ElementDict(ListObject.ModelFile.Key)
        Catch ex As Exception
            'file does not exist in dictionary -> Nothing will be returned
        End Try
        GetModelByDisplayInfo = Info
    End Function

    ''' <summary>
    ''' Returns the draft at the row's DraftIndex, or Nothing if the index is negative or the model
    ''' is not found. A model without drafts has a row with index 0; Item(0) then throws, and that
    ''' exception is also caught and gives Nothing.
    ''' </summary>
    Friend Function GetDependentModelByDisplayInfo(ByVal ListObject As DisplayModelInfo) As BaseFileInfo
        Dim RetInfo As BaseFileInfo = Nothing
        Try
            Dim ModelInfo As BaseModelInfo = ElementDict(ListObject.ModelFile.Key)
            If ListObject.DraftIndex >= 0 Then
                RetInfo = ModelInfo.DependentFiles.Item(ListObject.DraftIndex)
            End If
        Catch ex As Exception
            'file does not exist in dictionary -> Nothing will be returned
        End Try
        GetDependentModelByDisplayInfo = RetInfo
    End Function
#End Region

#Region "Visitor relevant functions"

    '***************************************************************************************************
    '** obtain model information and add it to the Element Dictionary
    Private Function AddToElementDictDelegate(ByVal OccNodeInfo As OccurrenceNodeInfo,
                                              ByVal OccObj As SolidEdgeAssembly_VALRETIA.Occurrence,
                                              ByVal SubOccObj As SolidEdgeAssembly_VALRETIA.SubOccurrence,
                                              ByVal FirstTime As Boolean) As Boolean

        Dim Info As BaseModelInfo = Nothing
        ' Only the first visit of a file is recorded. A later visit of the same model would
        ' otherwise make Add throw on the duplicate key.
        If FirstTime Then
            If OccObj IsNot Nothing Then
                Info = MInfoFactory.GetModelInfo(OccObj, OccNodeInfo, Not DoNotActivateOccurences)
            ElseIf SubOccObj IsNot Nothing Then
                Info = MInfoFactory.GetModelInfo(SubOccObj, OccNodeInfo, Not DoNotActivateOccurences)
            End If
            If Info IsNot Nothing Then
                ElementDict.Add(Info.ModelFile.Key, Info)
            End If
        End If
        ' Always True, for both visited and skipped nodes.
        Return True
    End Function

#End Region

#Region "Grouping relevant functions"

    Private Function DelShowHide(ByVal occInfo As OccurrenceNodeInfo,
                                 ByVal occ As SolidEdgeAssembly_VALRETIA.Occurrence,
                                 ByVal subOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence,
                                 ByVal first As Boolean) As Boolean

        ' Raised once per visited node, before the node is handled, so progress counts nodes
        ' rather than visibility changes.
        RaiseEvent IncrementProgress(1)
        If occ IsNot Nothing Then
            ShowHide(occ, occInfo, ShowHideElements)
        ElseIf subOcc IsNot Nothing Then
            ShowHide(subOcc, occInfo, ShowHideElements)
        End If
        Return True
    End Function

    '** check if item is in view list and show, else hide
    Private Sub ShowHide(ByVal ThisOccurrence As SolidEdgeAssembly_VALRETIA.Occurrence,
                         ByVal occInfo As OccurrenceNodeInfo,
                         ByVal VisibleList As List(Of String)
                         )

        ' The current Visible value is read before writing, so only real changes are sent to the
        ' application.
        If VisibleList.Contains(occInfo.Key) Then
            If Not ThisOccurrence.Visible Then
                ThisOccurrence.Visible = True
            End If
            ' A listed sub-assembly with no listed child would otherwise stay empty, since its
            ' children are hidden by their own visits. Its direct sub-occurrences are then all
            ' made visible. Level 1 nodes are Occurrence objects and deeper nodes are
            ' SubOccurrence objects, hence the two casts.
            If occInfo.IsAssembly AndAlso (Not IsAnyChildInVisibleList(occInfo, VisibleList)) Then
                If occInfo.AsmLevel = 1 Then
                    ShowAllChildrenParts(CType(occInfo.GetOccObject(ThisOccurrence.TopLevelDocument), SolidEdgeAssembly_VALRETIA.Occurrence))
                Else
                    ShowAllChildrenParts(CType(occInfo.GetOccObject(ThisOccurrence.TopLevelDocument), SolidEdgeAssembly_VALRETIA.SubOccurrence))
                End If

            End If
        Else
            If ThisOccurrence.Visible Then
                ThisOccurrence.Visible = False
            End If
        End If
    End Sub

    '** check if item is in view list and show, else hide 
    Private Sub ShowHide(ByVal ThisOccurrence As SolidEdgeAssembly_VALRETIA.SubOccurrence,
                         ByVal occInfo As OccurrenceNodeInfo,
                         ByVal VisibleList As List(Of String)
                         )

        If VisibleList.Contains(occInfo.Key) Then
            If Not ThisOccurrence.Visible Then
                ThisOccurrence.Visible = True
            End If
            ' A visible nested node needs visible ancestors, so each ancestor is shown and its key
            ' added to the list. A later check of that ancestor against the list then keeps it
            ' visible.
            ShowAllParents(ThisOccurrence.TopLevelDocument, occInfo, VisibleList)

            '***************** check lowest level has contents over -> make visible 
            If occInfo.IsAssembly AndAlso (Not IsAnyChildInVisibleList(occInfo, VisibleList)) Then
                If occInfo.AsmLevel = 1 Then
                    ShowAllChildrenParts(DirectCast(occInfo.GetOccObject(ThisOccurrence.TopLevelDocument), SolidEdgeAssembly_VALRETIA.Occurrence))
                Else
                    ShowAllChildrenParts(DirectCast(occInfo.GetOccObject(ThisOccurrence.TopLevelDocument), SolidEdgeAssembly_VALRETIA.SubOccurrence))
                End If
            End If
        Else
            If ThisOccurrence.Visible Then
                ThisOccurrence.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks only direct children, by their dictionary keys, not deeper descendants.
    ''' </summary>
    Private Function IsAnyChildInVisibleList(ByVal occInfo As OccurrenceNodeInfo,
                                             ByVal VisibleList As List(Of String)
                                             ) As Boolean
        For Each ThisChild As KeyValuePair(Of String, OccurrenceNodeInfo) In occInfo.Children
            If VisibleList.Contains(ThisChild.Key) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Only direct sub-occurrences are shown. Deeper levels are left as they are.
    ''' </summary>
    Private Sub ShowAllChildrenParts(ByVal Occ As SolidEdgeAssembly_VALRETIA.Occurrence)
        For Each SubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence In Occ.SubOccurrences
            SubOcc.Visible = True
        Next
    End Sub
    Private Sub ShowAllChildrenParts(ByVal Occ As SolidEdgeAssembly_VALRETIA.SubOccurrence)
        For Each SubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence In Occ.SubOccurrences
            SubOcc.Visible = True
        Next
    End Sub

    ''' <summary>
    ''' Walks up the tree one parent per call. Example: a level-3 node shows its level-2 parent,
    ''' then recurses and shows the level-1 parent, where it stops. A parent already in the list is
    ''' not touched again, but the walk still continues upward past it.
    ''' </summary>
    Private Sub ShowAllParents(ByVal AsmDoc As SolidEdgeAssembly_VALRETIA.AssemblyDocument,
                               ByVal occInfo As OccurrenceNodeInfo,
                               ByVal VisibleList As List(Of String)
                               )

        If Not (VisibleList.Contains(occInfo.Parent.Key)) Then
            VisibleList.Add(occInfo.Parent.Key)
            Dim ParentOccObj As Object = occInfo.Parent.GetOccObject(AsmDoc)
            If occInfo.Parent.AsmLevel = 1 Then
                CType(ParentOccObj, SolidEdgeAssembly_VALRETIA.Occurrence).Visible = True
            Else
                CType(ParentOccObj, SolidEdgeAssembly_VALRETIA.SubOccurrence).Visible = True
            End If
        End If
        If occInfo.Parent.AsmLevel > 1 Then
            ShowAllParents(AsmDoc, occInfo.Parent, VisibleList)
        End If
    End Sub

#End Region

End Class 'ElementData
