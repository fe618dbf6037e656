' Builds the model info for a file that is not in Teamcenter, either unmanaged or in built-in data
' management. The constructor fills status, check-out state, item and revision from the loaded
' Solid Edge document's summary info, and uses "?" placeholders when no document is passed.
' FindDraftDocuments then uses IsUnmanged to choose a where-used search and adds each draft it
' finds to DependentFiles.
Imports SolidEdgeFramework_VALRETIA

Class FileSystemModelInfo
    Inherits BaseModelInfo
    Public Property IsUnmanged As Boolean

    Public Sub New(ByVal OccDocInfo As SolidEdge.Model.OccurrenceDocumentInfo, ByVal Unmanged As Boolean, ByVal SEDoc As SolidEdgeFramework_VALRETIA.SolidEdgeDocument)
        MyBase.New(OccDocInfo)
        Me.IsUnmanged = Unmanged
        Me.ModelFile = New BaseFileInfo(OccDocInfo.FullFileName)
        Me.ModelFile.DatasetName = Me.ModelFile.Name
        ' With no document the status stays not-loaded. The status value is used as an index into
        ' L10NStatusNames, so that list must have an entry for every status that can occur.
        Dim SeStatus As DocumentStatus = DocumentStatus.seDocumentNotLoaded
        If Not (SEDoc Is Nothing) Then
            SeStatus = SEDoc.Status
        End If
        Me.ModelFile.Status = L10NStatusNames(SeStatus)
        Me.ElementTypeDisplayName = L10NDefaultElementName
        Me.ModelFile.IsCheckedOut = SeStatus = DocumentStatus.seDocumentLoadedCheckedOut
        If Not (SEDoc Is Nothing) Then
            Try
                If Me.ModelFile.IsCheckedOut Then
                    ' The last saving user is taken as the check-out owner. If that user is
                    ' someone else, IsCheckedOut is reset, so it means checked out by the current
                    ' user only.
                    Me.ModelFile.CheckedOutByUser = CType(SEDoc.SummaryInfo, SummaryInfo).LastSavedBy
                    Me.ModelFile.IsCheckedOutOther = Not IsCurrentUser(Me.ModelFile.CheckedOutByUser)
                    If Me.ModelFile.IsCheckedOutOther Then
                        Me.ModelFile.IsCheckedOut = False
                    End If
                End If
                ' An exception while reading summary info leaves the remaining fields unset,
                ' including the ItemName fallback.
                Me.ItemID = CType(SEDoc.SummaryInfo, SummaryInfo).DocumentNumber
                Me.RevID = CType(SEDoc.SummaryInfo, SummaryInfo).RevisionNumber
                If String.IsNullOrWhiteSpace(Me.ItemName) Then
                    Me.ItemName = Me.ModelFile.FileName
                End If
            Catch ex As Exception
                'seams because SeDoc is invalid
            End Try
        Else
            'Model doc cannot be loaded
            Me.ItemID = "?"
            Me.RevID = "?"
            Me.ItemName = Me.ModelFile.FileName
        End If
    End Sub

    ''' <summary>
    ''' get Drafts
    ''' </summary>
    ''' <remarks></remarks>
    Friend Overrides Sub FindDraftDocuments(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application)
        If Me.IsUnmanged Then
            FindUnmangedDraftFiles(SEAppl)
        Else
            FindBiDMDraftFiles(SEAppl)
        End If
    End Sub

    ''' <summary>
    ''' Find Drafts in unmanaged mode
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FindUnmangedDraftFiles(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application)
        Dim DraftFiles As List(Of String) = SE_NotManged.FindWhereUsedDFT(SEAppl, Me.ModelFile.FullFileName)
        ' An empty result leaves HasDraft unchanged. Results are appended without clearing, so a
        ' repeated call adds the same drafts twice.
        For Each item In DraftFiles
            Dim Draft As New BaseFileInfo(item)
            Draft.DatasetName = Draft.Name
            Me.DependentFiles.Add(Draft)
            Me.HasDraft = True
        Next
    End Sub

    ''' <summary>
    ''' Find drafst in buildin managed mode
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FindBiDMDraftFiles(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application)
        Dim DraftFiles As List(Of String) = SE_BiDM.FindWhereUsedDFT(SEAppl, Me.ModelFile.FullFileName)
        For Each item In DraftFiles
            Dim Draft As New BaseFileInfo(item)
            Draft.DatasetName = Draft.Name
            Me.DependentFiles.Add(Draft)
            Me.HasDraft = True
        Next
    End Sub

    ''' <summary>
    ''' Check if user is this checkedout user
    ''' </summary>
    ''' <param name="LastSavingUser"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsCurrentUser(ByVal LastSavingUser As String) As Boolean
        Dim CurrentUser As String = ""
        CurrentUser = System.Security.Principal.WindowsIdentity.GetCurrent.Name
        If CurrentUser.Contains("\") Then
            CurrentUser = CurrentUser.Substring(CurrentUser.LastIndexOf("\") + 1)
        End If
        Return CurrentUser = LastSavingUser
    End Function


End Class
