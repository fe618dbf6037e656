''' <summary>
''' one instance from BaseModelInfo per dependent document (drawing, GA, ...)
''' </summary>
Friend Class DisplayModelInfo
    Inherits BaseModelInfo

    ''' <summary>
    ''' ID and revision joined by a slash, for example "100/A".
    ''' </summary>
    Public ItemIdAndRev As String

    ''' <summary>
    ''' Position of DraftFile in the source model's DependentFiles.
    ''' </summary>
    Public DraftIndex As Integer

    'copy from Dependent File, negative index in DraftIndex = no draft
    Public DraftFile As BaseFileInfo

    ''' <summary>
    ''' Copies only selected fields from the model; ModelFile and DraftFile refer to the same
    ''' objects as the source, not copies. MDraftIndex must not be negative, because a negative
    ''' value passes the Count test and is then used as a list index.
    ''' </summary>
    Public Sub New(ByVal MModel As BaseModelInfo, ByVal MDraftIndex As Integer)

        MyBase.New()

        AsmLevel = MModel.AsmLevel
        IsAssembly = MModel.IsAssembly
        HasDraft = MModel.HasDraft

        ItemID = MModel.ItemID
        RevID = MModel.RevID
        ItemIdAndRev = MModel.ItemID & "/" & MModel.RevID

        ItemName = MModel.ItemName
        ElementTypeDisplayName = MModel.ElementTypeDisplayName

        ModelFile = MModel.ModelFile

        ' An index at or beyond Count produces a row without a draft; for a model with no
        ' dependents, index 0 gives DraftIndex -1.
        If MDraftIndex < MModel.DependentFiles.Count Then
            DraftIndex = MDraftIndex
            DraftFile = MModel.DependentFiles(MDraftIndex)
            ' The draft is out of date only when the model compares greater (newer TC time or save
            ' date); a missing file compares as 0, so it is not flagged.
            DraftIsOutOfDate = ModelFile.CompareTo(DraftFile) > 0
        Else
            DraftIndex = -1
            DraftIsOutOfDate = False
            ' An empty placeholder keeps DraftFile non-null for code that reads it.
            DraftFile = New BaseFileInfo
        End If

    End Sub

    ''' <summary>
    ''' Rows are built from data a model instance has already gathered, so this has nothing to
    ''' search.
    ''' </summary>
    Friend Overrides Sub FindDraftDocuments(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application)
        'not used here
    End Sub

    Public DraftIsOutOfDate As Boolean

End Class
