Imports DrawingFinder.SolidEdge.Model
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgePart_VALRETIA
Imports SolidEdgeAssembly_VALRETIA

''' <summary>
''' Check managed mode and create corresponding model info types
''' </summary>
''' <remarks></remarks>
Friend Class ModelInfoFactory

    ''' <summary>
    ''' Handle different managed modes
    ''' </summary>
    ''' <remarks></remarks>
    Friend Enum EManagedMode As Integer
        ''' <summary>
        ''' Unmanaged and BuildIn both produce FileSystemModelInfo. The two Teamcenter modes produce
        ''' TeamcenterModelInfo.
        ''' </summary>
        Unmanaged = 0
        BuildIn = 1
        TeamcenterOffline = 2
        TeamcenterLoggedIn = 3
    End Enum

    ''' <summary>
    ''' Current managed mode state
    ''' </summary>
    ''' <remarks></remarks>
    Public Property MgmMode As EManagedMode
    ''' <summary>
    ''' Used SE versio
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SEMainVersion As Integer
    ''' <summary>
    ''' oTC and CachePath are set only in InitTeamcenter, which only GetTopModelInfo calls. In
    ''' Teamcenter modes the top model must be built before any sub-model, otherwise Nothing and ""
    ''' are passed on.
    ''' </summary>
    Private oTC As SolidEdgeFramework_VALRETIA.SolidEdgeTCE = Nothing
    ''' <summary>
    ''' TC may be offline, need TC cache path for part, drafts
    ''' </summary>
    ''' <remarks></remarks>
    Private CachePath As String = ""

    ''' <summary>
    ''' Load unmaged type
    ''' </summary>
    ''' <param name="DefaultElementName"></param>
    ''' <param name="StatNames"></param>
    ''' <remarks></remarks>
    Public Sub SetL10NStrings(ByVal DefaultElementName As String, ByVal StatNames As List(Of String))
        ' These values are shared by all model infos, so this must run before any model info is
        ' created.
        BaseModelInfo.L10NDefaultElementName = DefaultElementName
        BaseModelInfo.L10NStatusNames = StatNames
    End Sub

    ''' Build info for root documents
    ''' <summary>
    ''' Top assembly
    ''' </summary>
    ''' <param name="TopDoc"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetModelInfo(ByVal TopDoc As AssemblyDocument) As BaseModelInfo
        ' A root document has no occurrence, so its document info is built from the document
        ' itself.
        Dim OccDocInfo1 As New OccurrenceDocumentInfo(TopDoc)
        Return GetTopModelInfo(TryCast(TopDoc, SolidEdgeDocument), OccDocInfo1)
    End Function

    ''' <summary>
    ''' Top part
    ''' </summary>
    ''' <param name="TopDoc"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetModelInfo(ByVal TopDoc As PartDocument) As BaseModelInfo
        Dim OccDocInfo1 As New OccurrenceDocumentInfo(TopDoc)
        Return GetTopModelInfo(TryCast(TopDoc, SolidEdgeDocument), OccDocInfo1)
    End Function

    ''' <summary>
    ''' Top sheet metal
    ''' </summary>
    ''' <param name="TopDoc"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetModelInfo(ByVal TopDoc As SheetMetalDocument) As BaseModelInfo
        Dim OccDocInfo1 As New OccurrenceDocumentInfo(TopDoc)
        Return GetTopModelInfo(TryCast(TopDoc, SolidEdgeDocument), OccDocInfo1)
    End Function

    ''' <summary>
    ''' Build info for sub-assemblys and parts
    ''' </summary>
    ''' <param name="Occ"></param>
    ''' <param name="OccNodeInfo"></param>
    ''' <param name="DoActivate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetModelInfo(ByVal Occ As Occurrence, ByVal OccNodeInfo As OccurrenceNodeInfo, ByVal DoActivate As Boolean) As BaseModelInfo
        Dim Doc As SolidEdgeDocument = Nothing
        ' When DoActivate is False, the occurrence document is not read. FileSystemModelInfo then
        ' reports "not loaded" with "?" as ids.
        If DoActivate Then
            Doc = CType(Occ.OccurrenceDocument, SolidEdgeDocument)
        End If
        ' File data comes from the node info, not from the occurrence.
        Return GetSubModelInfo(Doc, OccNodeInfo.OccurrenceDocumentInfo)
    End Function

    ''' <summary>
    ''' Build info for subparts
    ''' </summary>
    ''' <param name="SubOcc"></param>
    ''' <param name="OccNodeInfo"></param>
    ''' <param name="DoActivate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetModelInfo(ByVal SubOcc As SubOccurrence, ByVal OccNodeInfo As OccurrenceNodeInfo, ByVal DoActivate As Boolean) As BaseModelInfo
        Dim Doc As SolidEdgeDocument = Nothing
        If DoActivate Then
            Doc = CType(SubOcc.SubOccurrenceDocument, SolidEdgeDocument)
        End If
        Return GetSubModelInfo(Doc, OccNodeInfo.OccurrenceDocumentInfo)
    End Function

    ''' <summary>
    ''' Get Model info by check managed mode
    ''' </summary>
    ''' <param name="TopDoc"></param>
    ''' <param name="OccDocInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetTopModelInfo(ByVal TopDoc As SolidEdgeDocument, ByVal OccDocInfo As OccurrenceDocumentInfo) As BaseModelInfo
        Select Case MgmMode
            Case EManagedMode.Unmanaged
                ' This is True only in Unmanaged mode. BuildIn passes False, which selects the
                ' built-in data management draft search.
                Return New FileSystemModelInfo(OccDocInfo, MgmMode = EManagedMode.Unmanaged, TopDoc)
            Case EManagedMode.BuildIn
                Return New FileSystemModelInfo(OccDocInfo, MgmMode = EManagedMode.Unmanaged, TopDoc)
            Case EManagedMode.TeamcenterOffline, EManagedMode.TeamcenterLoggedIn
                ' This refreshes oTC and CachePath for every top-level build.
                InitTeamcenter(TopDoc.Application)
                ' The flag is True only in offline mode.
                Return New TeamcenterModelInfo(OccDocInfo, MgmMode = EManagedMode.TeamcenterOffline, oTC, CachePath)
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Get model info for parts
    ''' </summary>
    ''' <param name="SubDoc"></param>
    ''' <param name="OccDocInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetSubModelInfo(ByVal SubDoc As SolidEdgeDocument, ByVal OccDocInfo As OccurrenceDocumentInfo) As BaseModelInfo
        ' Non-graphic documents, like an unknown mode, return Nothing, so callers must handle
        ' Nothing.
        If Not OccDocInfo.IsNonGraphic Then
            Select Case MgmMode
                Case EManagedMode.Unmanaged
                    Return New FileSystemModelInfo(OccDocInfo, MgmMode = EManagedMode.Unmanaged, SubDoc)
                Case EManagedMode.BuildIn
                    Return New FileSystemModelInfo(OccDocInfo, MgmMode = EManagedMode.Unmanaged, SubDoc)
                Case EManagedMode.TeamcenterOffline
                    ' This relies on oTC and CachePath from the last GetTopModelInfo call.
                    Return New TeamcenterModelInfo(OccDocInfo, MgmMode = EManagedMode.TeamcenterOffline, oTC, CachePath)
                Case EManagedMode.TeamcenterLoggedIn
                    Return New TeamcenterModelInfo(OccDocInfo, MgmMode = EManagedMode.TeamcenterOffline, oTC, CachePath)
                Case Else
                    Return Nothing
            End Select
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Get Teamcenter object and cache path
    ''' </summary>
    ''' <param name="SEAppl"></param>
    ''' <remarks></remarks>
    Private Sub InitTeamcenter(ByVal SEAppl As Object)
        ' SEAppl is late-bound. On any error, oTC and CachePath keep their previous values and no
        ' error reaches the caller.
        Try
            oTC = SEAppl.SolidEdgeTCE
            ' The cache path is read from SE_Teamcenter, not from oTC.
            CachePath = SE_Teamcenter.CachePath
        Catch ex As Exception
            'We don`t care if it`s not installed
        End Try
    End Sub

End Class
