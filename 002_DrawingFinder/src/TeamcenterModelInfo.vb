' Builds model information for a Solid Edge document held in Teamcenter. The constructor fills in
' the item, revision, type and check-out details from the document's ixf data and, when online,
' from the Teamcenter object. The offline flag set at construction decides every later step.
' FindDraftDocuments runs either a server search or a local where-used search for draft files,
' adds each one to DependentFiles and sets HasDraft. ReadDraftIXF is the shared step that
' refreshes one draft entry's dataset name and check-out flags, and RereadDraftInfo repeats it for
' every draft already found.
Imports VALRETIA.Framework
Imports VALRETIA.SolidEdge
Imports DrawingFinder.SolidEdge.Model

''' <summary>
''' Handles attributes and methods for an SolidEdge Model occurrence document in TC enviroment.
''' </summary>
''' <remarks></remarks>
Friend Class TeamcenterModelInfo
  Inherits BaseModelInfo
#Region "Member Variables"
  Private _IsTCOffline As Boolean
  Private _CachePath As String
#End Region

#Region "Properties"
  Public Property IsTCOffline As Boolean
    Get
      Return _IsTCOffline
    End Get
    Set(value As Boolean)
      _IsTCOffline = value
    End Set
  End Property

  Public Property CachePath As String
    Get
      Return _CachePath
    End Get
    Set(value As String)
      _CachePath = value
    End Set
  End Property
#End Region

#Region "Constructor"
  ''' <summary>
  ''' Returns early whenever TCObject is Nothing, in either mode, and leaves only the base fields
  ''' and the two stored settings. An exception ends the read without a message and keeps whatever
  ''' was set before it.
  ''' </summary>
  Friend Sub New(ByVal OccDocInfo As OccurrenceDocumentInfo, ByVal TCOffline As Boolean, ByVal TCObject As SolidEdgeFramework_VALRETIA.SolidEdgeTCE, ByVal Cache As String)
    MyBase.New(OccDocInfo)
    IsTCOffline = TCOffline
    CachePath = Cache
    Try

      If TCObject Is Nothing Then
        Exit Sub
      End If

      ' Online, ItemID and RevID come from the server here. Offline, they are taken from the ixf
      ' data inside the With block below.
      If TCOffline = False Then
        ' Get the information to be used during updates.
        TCObject.GetDocumentUID(OccDocInfo.FullFileName, ItemID, RevID)
      End If

      ' Read information from ixf file.
      Dim ixfInfo = New SE_Teamcenter.IxfInfo(OccDocInfo.FullFileName)
      ' ModelFile must exist before the With block because the block sets its flags, dataset name
      ' and status.
      ModelFile = New BaseFileInfo(OccDocInfo.FullFileName, ixfInfo.FileTCDateSeconds)
      With ixfInfo
        If TCOffline = True Then
          ItemID = .ItemID
          RevID = .RevisionID
          ModelFile.IsCheckedOut = .CheckedOut
          ModelFile.IsCheckedOutOther = .CheckedOutOther
        Else
          'Get TC access Information
          Dim Access = TCObject.IsTeamCenterFileCheckedOut(ModelFile.FullFileName)
          ' Access 1 sets IsCheckedOut and access 2 sets IsCheckedOutOther. Any other value leaves
          ' both flags as the new BaseFileInfo had them.
          If Access = 1 Then
            ModelFile.IsCheckedOut = True
          ElseIf Access = 2 Then
            ModelFile.IsCheckedOutOther = True
          End If
        End If

        ItemType = .ItemType
        ' If the ixf data has an empty display name, the name is looked up by item type in
        ' ModelFilter.TCTypeDictionary. If the type is not a key there, ElementTypeDisplayName
        ' stays unchanged.
        If .ItemTypeDisplayName = "" Then ' Assign type display name from list
          If ModelFilter.TCTypeDictionary.ContainsKey(.ItemType) Then
            ElementTypeDisplayName = ModelFilter.TCTypeDictionary(.ItemType)
          End If
        Else
          ElementTypeDisplayName = .ItemTypeDisplayName
        End If

        ItemName = .ItemName
        RevisionObjInfo = .RevisionObjString
        RevisionType = .RevisionType
        ModelFile.DatasetName = .DSName
        ModelFile.Status = .RevisionStatus
      End With
    Catch ex As Exception
    End Try
  End Sub
#End Region

#Region "Subs for finding objects"
  ''' <summary>
  ''' Going to file system for Dft (method overload)
  ''' </summary>
  ''' <param name="SEAppl">Solid Edge application window.</param>
  ''' <remarks></remarks>
  Friend Overrides Sub FindDraftDocuments(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application)
    If IsTCOffline = True Then
      FindTCOfflineDraftFiles(SEAppl)
    Else
      FindTCDraftFiles(SEAppl)
    End If
  End Sub
#End Region

#Region "Information"
  ''' <summary>
  ''' Re-reads every entry already in DependentFiles. It uses the server when online and only the
  ''' ixf data when offline.
  ''' </summary>
  Friend Sub RereadDraftInfo(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application)

    Dim SEECObject As SolidEdgeFramework_VALRETIA.SolidEdgeTCE = SEAppl.SolidEdgeTCE
    For Each DraftDBaseFileInfo In DependentFiles
      ReadDraftIXF(SEECObject, Not IsTCOffline, DraftDBaseFileInfo)
    Next

  End Sub
#End Region

#Region "Private Code"
  ''' <summary>
  ''' Finding Dft files. 
  ''' </summary>
  ''' <param name="SEAppl">Solid Edge application window.</param>
  ''' <remarks></remarks>
  Private Sub FindTCDraftFiles(SEAppl As SolidEdgeFramework_VALRETIA.Application)
    Dim SEECObject As SolidEdgeFramework_VALRETIA.SolidEdgeTCE
    Dim ListOfFiles As Object = Nothing
    Dim ListFileCount As Long = 0
    Dim NextFile As String = ""
    Dim DraftDBaseFileInfo As BaseFileInfo = Nothing

    ' Does nothing when offline. An error from the server call or from the loop stops the search,
    ' and drafts already added stay in the list.
    If IsTCOffline = False Then

      Try
        SEECObject = SEAppl.SolidEdgeTCE
        SEECObject.GetListOfFilesFromTeamcenterServer(ItemID, RevID, ListOfFiles, ListFileCount)
        ' Check if the list returned from TC contains a draft file
        ' and if the draft file exists in the cache read its information.

        For Index = 0 To ListFileCount - 1
          'check if there is a dft file in list
          If ListOfFiles(Index).ToString.ToLower.EndsWith(".dft") Then
            HasDraft = True
            ' Server file names are resolved against the cache folder, so "A.dft" becomes
            ' CachePath\A.dft.
            NextFile = System.IO.Path.Combine(CachePath, ListOfFiles(Index).ToString)
            ' Only a draft present in the cache gets its ixf details read. A missing one is still
            ' listed, with a timestamp of 0 and no dataset or check-out data.
            If System.IO.File.Exists(NextFile) = True Then
              DraftDBaseFileInfo = New BaseFileInfo(CachePath, NextFile, 0)
              ReadDraftIXF(SEECObject, True, DraftDBaseFileInfo)
              DependentFiles.Add(DraftDBaseFileInfo)
            Else
              DraftDBaseFileInfo = New BaseFileInfo(NextFile, 0)
              DependentFiles.Add(DraftDBaseFileInfo)
            End If
          End If
        Next
        ListOfFiles = Nothing


      Catch ex As Exception
      End Try
    End If
  End Sub

  ''' <summary>
  ''' This methode checks for for dft in offline mode
  ''' </summary>
  ''' <param name="SEAppl">Solid Edge application window.</param>
  ''' <remarks></remarks>
  Private Sub FindTCOfflineDraftFiles(SEAppl As SolidEdgeFramework_VALRETIA.Application)
    ' Offline, drafts are found by a where-used search on the model's full path, and each draft's
    ' timestamp comes from its own ixf data.
    Dim listOfdrafts = SE_NotManged.FindWhereUsedDFT(SEAppl, ModelFile.FullFileName)
    Dim DraftDBaseFileInfo As BaseFileInfo = Nothing
    Dim ixfInfo As SE_Teamcenter.IxfInfo = Nothing
    For Each draftPath In listOfdrafts
      HasDraft = True
      ixfInfo = New SE_Teamcenter.IxfInfo(draftPath)
      DraftDBaseFileInfo = New BaseFileInfo(CachePath, draftPath, ixfInfo.FileTCDateSeconds)
      ' Nothing is passed for the Teamcenter object because offline reading never uses it.
      ReadDraftIXF(Nothing, False, DraftDBaseFileInfo)
      DependentFiles.Add(DraftDBaseFileInfo)
    Next
  End Sub

  Private Sub ReadDraftIXF(ByVal SEECObject As SolidEdgeFramework_VALRETIA.SolidEdgeTCE, ByVal TCOnline As Boolean, ByRef DraftFileInfo As BaseFileInfo)
    ' A Nothing entry is skipped.
    If DraftFileInfo Is Nothing = False Then
      Dim ixfInfo = New SE_Teamcenter.IxfInfo(DraftFileInfo.FullFileName)
      With DraftFileInfo

        ' The entry is refreshed with the ixf timestamp before its dataset name and flags are
        ' filled in.
        .Refresh(ixfInfo.FileTCDateSeconds)

        If TCOnline = True Then
          SEECObject.GetDatasetNameFromCookie(.FullFileName, .DatasetName)

          'Get TC access Information
          Dim Access = SEECObject.IsTeamCenterFileCheckedOut(.FullFileName)
          ' Both flags are assigned every time, so a re-read clears stale state. For example,
          ' access 0 sets both to False.
          .IsCheckedOut = (Access = 1)
          .IsCheckedOutOther = (Access = 2)
        Else
          .DatasetName = ixfInfo.DSName
          .IsCheckedOut = ixfInfo.CheckedOut
          .IsCheckedOutOther = ixfInfo.CheckedOutOther
        End If
      End With
    End If
  End Sub
#End Region

End Class
