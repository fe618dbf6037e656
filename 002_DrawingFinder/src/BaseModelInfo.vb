' Holds one model file together with the files found to depend on it, plus item, revision and
' assembly facts about the model. Subclasses must implement FindDraftDocuments, which receives the
' Solid Edge application, to locate the dependent drafts. DisplayModelInfo flattens one instance
' into one row per dependent file. The localized status names and default element name are Shared,
' so one assignment serves every instance of every subclass. The constructor taking an
' OccurrenceDocumentInfo takes the assembly level and assembly flag from an occurrence scan.
Imports DrawingFinder.SolidEdge.Model

''' <summary>
''' stores demanded facts for one model and all dependent drawings
''' </summary>
Friend MustInherit Class BaseModelInfo

    ''' <summary>
    ''' Shared by every instance; it stays Nothing until a caller assigns it.
    ''' </summary>
    Private Shared _L10NStatusNames As List(Of String)
    Public Shared Property L10NStatusNames() As List(Of String)
        Get
            Return _L10NStatusNames
        End Get
        Set(ByVal value As List(Of String))
            _L10NStatusNames = value
        End Set
    End Property
    Private Shared _L10NDefaultElementName As String
    Public Shared Property L10NDefaultElementName() As String
        Get
            Return _L10NDefaultElementName
        End Get
        Set(ByVal value As String)
            _L10NDefaultElementName = value
        End Set
    End Property

    ''' <summary>
    ''' Compared against each entry of DependentFiles to decide whether that draft is older than the
    ''' model.
    ''' </summary>
    Private _ModelFile As BaseFileInfo
    Public Property ModelFile() As BaseFileInfo
        Get
            Return _ModelFile
        End Get
        Set(ByVal value As BaseFileInfo)
            _ModelFile = value
        End Set
    End Property

    ''' <summary>
    ''' The list position of each entry is the draft index that DisplayModelInfo copies into its
    ''' rows.
    ''' </summary>
    Private _DependentFiles As List(Of BaseFileInfo)
    Public Property DependentFiles() As List(Of BaseFileInfo)
        Get
            Return _DependentFiles
        End Get
        Set(ByVal value As List(Of BaseFileInfo))
            _DependentFiles = value
        End Set
    End Property


    ''' <summary>
    ''' Taken from the occurrence's AsmLevelFirstFound when built from an OccurrenceDocumentInfo.
    ''' </summary>
    Private _AsmLevel As Integer
    Public Property AsmLevel() As Integer
        Get
            Return _AsmLevel
        End Get
        Set(ByVal value As Integer)
            _AsmLevel = value
        End Set
    End Property

    Private _IsAssembly As Boolean
    Public Property IsAssembly() As Boolean
        Get
            Return _IsAssembly
        End Get
        Set(ByVal value As Boolean)
            _IsAssembly = value
        End Set
    End Property

    ''' <summary>
    ''' Set separately from DependentFiles; nothing here keeps it in step with the list's count.
    ''' </summary>
    Private _HasDraft As Boolean = False
    Public Property HasDraft() As Boolean
        Get
            Return _HasDraft
        End Get
        Set(ByVal value As Boolean)
            _HasDraft = value
        End Set
    End Property

    Private _ItemID As String = ""
    Public Property ItemID() As String
        Get
            Return _ItemID
        End Get
        Set(ByVal value As String)
            _ItemID = value
        End Set
    End Property


    Private _RevID As String = ""
    Public Property RevID() As String
        Get
            Return _RevID
        End Get
        Set(ByVal value As String)
            _RevID = value
        End Set
    End Property

    Private _ItemType As String = ""
    Public Property ItemType() As String
        Get
            Return _ItemType
        End Get
        Set(ByVal value As String)
            _ItemType = value
        End Set
    End Property

    Private _ItemName As String = ""
    Public Property ItemName() As String
        Get
            Return _ItemName
        End Get
        Set(ByVal value As String)
            _ItemName = value
        End Set
    End Property

    Private _RevisionObjInfo As String = ""
    Public Property RevisionObjInfo() As String
        Get
            Return _RevisionObjInfo
        End Get
        Set(ByVal value As String)
            _RevisionObjInfo = value
        End Set
    End Property

    Private _RevisionType As String = ""
    Public Property RevisionType() As String
        Get
            Return _RevisionType
        End Get
        Set(ByVal value As String)
            _RevisionType = value
        End Set
    End Property

    Private _ElementTypeDisplayName As String = ""
    Public Property ElementTypeDisplayName() As String
        Get
            Return _ElementTypeDisplayName
        End Get
        Set(ByVal value As String)
            _ElementTypeDisplayName = value
        End Set
    End Property


    ''' <summary>
    ''' Creates the empty list so that ToString and DisplayModelInfo can read Count before any
    ''' drafts are found.
    ''' </summary>
    Public Sub New()
        DependentFiles = New List(Of BaseFileInfo)
    End Sub

    Public Sub New(ByVal OccDocInfo As OccurrenceDocumentInfo)
        Me.New()
        AsmLevel = OccDocInfo.AsmLevelFirstFound
        IsAssembly = OccDocInfo.IsAssembly
    End Sub

    ''' <summary>
    ''' Subclasses fill DependentFiles using the given Solid Edge application.
    ''' </summary>
    Friend MustOverride Sub FindDraftDocuments(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application)

    ''' <summary>
    ''' Example: ItemID "100", RevID "A", ItemName "Bracket" and two dependents give "ModelInfo:
    ''' 100/A-Bracket (2)".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("ModelInfo: {0}/{1}-{2} ({3})", ItemID, RevID, ItemName, DependentFiles.Count)
    End Function

End Class
