' Keeps translations in a DataSet with three linked tables (languages, categories and
' translations) and answers lookups against it. The protected constructor builds a seeded empty
' schema, while the public one loads a saved XML file. Each lookup first maps a name to an integer
' ID through CategoryIndex or LanguageIndex, which compare against the upper-cased name.
' GetTranslation then filters translation rows by both IDs plus the exact key. An unknown name or
' key yields an empty string rather than an error.
Imports VALRETIA_Framework

Public Class LangTranslations

  ' Declare all following constants to make sure the dataset remains consistent
  Protected Const DT_LAN As String = "P_Languages"
  Protected Const DF_LAN_ID As String = "LangID"
  Protected Const DF_LAN_LOC As String = "LocalName"
  Protected Const DF_LAN_LOC_NAME As String = "LongLocalName"
  ''' <summary>
  ''' Serves both as the seeded language row's LocalName and as the culture name used to get its
  ''' English long name.
  ''' </summary>
  Public Const DF_LAN_PRIM_LAN As String = "EN"

  Protected Const DT_CAT As String = "P_Categories"
  Protected Const DF_CAT_ID As String = "CatID"
  Protected Const DF_CAT_NAME As String = "CategoryName"
  ''' <summary>
  ''' Seeded as category 0, and lookups upper-case the requested name, so a stored category name
  ''' matches only if it is stored in upper case.
  ''' </summary>
  Public Const DF_CAT_INTERNAL_NAME As String = "INTERN"

  Protected Const DT_TRAN As String = "P_Translations"
  Protected Const DF_TRAN_CAT_ID As String = "CategoryID"
  Protected Const DF_TRAN_LAN_ID As String = "LangID"
  Protected Const DF_TRAN_KEY As String = "Keyword"
  Protected Const DF_TRAN_TEXT As String = "LocalText"

  ' *********************************************************
  ' Private Declarations
  ' *********************************************************

  Private _DS As DataSet

  Protected _SourceFile As String = "", _DataChanged As Boolean = False

  Protected Sub New()
    ' A dataset built this way has no source file, so SourceFile stays empty.
    _DS = CreateBaseDataset()
  End Sub

  Public Sub New(ByVal DataSetFile As String)
    ' With an empty or missing path, no dataset is created and _DS stays Nothing; GetTranslation
    ' checks for that case.
    If (Not String.IsNullOrEmpty(DataSetFile)) AndAlso IO.File.Exists(DataSetFile) Then
      _DS = New DataSet
      ' ReadXml brings in whatever tables the file holds, and the lookups below expect the three
      ' tables named above.
      _DS.ReadXml(DataSetFile)
      _SourceFile = DataSetFile
    End If
  End Sub

  Public ReadOnly Property Dataset As DataSet
    Get
      Return _DS
    End Get
  End Property

  Public ReadOnly Property SourceFile As String
    Get
      Return _SourceFile
    End Get
  End Property

  Public ReadOnly Property DataChanged As Boolean
    Get
      Return _DataChanged
    End Get
  End Property

  Public ReadOnly Property CategoryCount As Integer
    Get
      Return _DS.Tables.Item(DT_CAT).Rows.Count
    End Get
  End Property

  Public ReadOnly Property LanguageCount As Integer
    Get
      Return _DS.Tables.Item(DT_LAN).Rows.Count
    End Get
  End Property

  Public ReadOnly Property TranslationCount As Integer
    Get
      Return _DS.Tables.Item(DT_TRAN).Rows.Count
    End Get
  End Property

  ''' <summary>
  ''' As the default property, obj("NAME") tests whether a category exists; ID 0 is a real category,
  ''' so the test is &gt;= 0.
  ''' </summary>
  Default Public ReadOnly Property HasCategory(ByVal CatName As String) As Boolean
    Get
      Return CategoryIndex(CatName) >= 0
    End Get
  End Property

  Public ReadOnly Property HasLanguage(ByVal LangName As String) As Boolean
    Get
      ' Language IDs start at 1 in the seeded table, and LanguageIndex returns -1 when no name
      ' matches.
      Return LanguageIndex(LangName) > 0
    End Get
  End Property

  Public ReadOnly Property Language(ByVal index As Integer) As String
    Get
      ' The index is matched against the LangID column, not used as a row position, and the first
      ' matching row's LocalName is returned.
      Dim filter As String = String.Format("{0} = '{1}'", DF_LAN_ID, index.ToString)
      Dim dv As New DataView(_DS.Tables.Item(DT_LAN), filter, DF_LAN_ID, DataViewRowState.CurrentRows)
      Return dv(0).Item(DF_LAN_LOC).ToString
    End Get
  End Property

  Public ReadOnly Property Category(ByVal index As Integer) As String
    Get
      Dim filter As String = String.Format("{0} = '{1}'", DF_CAT_ID, index.ToString)
      Dim dv As New DataView(_DS.Tables.Item(DT_CAT), filter, DF_CAT_ID, DataViewRowState.CurrentRows)
      Return dv(0).Item(DF_CAT_NAME).ToString
    End Get
  End Property

  Public Function CategoryIndex(ByVal CatName As String) As Integer
    ' Stored names are compared with the upper-cased argument, so "intern" finds the seeded
    ' "INTERN" row and returns 0.
    Dim cats = From L In _DS.Tables.Item(DT_CAT) Where L.Field(Of String)(DF_CAT_NAME) = CatName.ToUpper

    If cats.Count > 0 Then
      Return cats.First.Field(Of Integer)(DF_CAT_ID)
    Else
      Return -1
    End If
  End Function

  Public Function LanguageIndex(ByVal LangName As String) As Integer
    ' Likewise "en" matches the seeded "EN" row and returns 1.
    Dim Langs = From L In _DS.Tables.Item(DT_LAN) Where L.Field(Of String)(DF_LAN_LOC) = LangName.ToUpper

    If Langs.Count > 0 Then
      Return Langs.First.Field(Of Integer)(DF_LAN_ID)
    Else
      Return -1
    End If
  End Function

  Public Function DoTranslation(ByVal CatName As String, ByVal LangLocal As String, ByVal Key As String) As String
    Return GetTranslation(CatName, LangLocal, Key)
  End Function

  Public Function GetTranslation(ByVal CatName As String, ByVal LangLocal As String, ByVal Key As String) As String
    If _DS Is Nothing Then
      Throw New ArgumentNullException
    End If

    Dim iCatID = CategoryIndex(CatName)
    Dim iLangID = LanguageIndex(LangLocal)

    ' If either name is unknown, the result is -1, so an empty string is returned without querying
    ' translations.
    If iCatID < 0 Or iLangID < 0 Then
      Return ""
    End If

    ' The key is matched exactly, case included, unlike the category and language names. For
    ' example, GetTranslation("intern", "en", "INTERN") resolves IDs 0 and 1 and returns
    ' "Internal".
    Dim query = From L In _DS.Tables.Item(DT_TRAN) Where L.Field(Of Integer)(DF_TRAN_CAT_ID) = iCatID And L.Field(Of Integer)(DF_TRAN_LAN_ID) = iLangID _
                And L.Field(Of String)(DF_TRAN_KEY) = Key
    If query.Count > 0 Then
      Return query.First.Field(Of String)(DF_TRAN_TEXT)
    Else
      Return ""
    End If
  End Function

  Private Function CreateBaseDataset() As DataSet
    Dim DS = New DataSet

    Dim dtLan As DataTable = GetLanguagesTable()
    Dim dtCategory As DataTable = GetCategoriesTable()
    Dim dtTransl As DataTable = GetTranslationsTable()


    DS.Tables.Add(dtCategory)
    DS.Tables.Add(dtLan)
    DS.Tables.Add(dtTransl)

    ' Because createConstraints is True, each relation adds a foreign-key constraint, so every
    ' translation row must point at an existing category ID and language ID. The tables must
    ' already be in the set before the relations are added.
    DS.Relations.Add("CategoryTranslations", New DataColumn() {dtCategory.Columns.Item(0)}, New DataColumn() {dtTransl.Columns.Item(0)}, True)
    DS.Relations.Add("LanguageTranslations", New DataColumn() {dtLan.Columns.Item(0)}, New DataColumn() {dtTransl.Columns.Item(1)}, True)

    Return DS
  End Function

  Private Function GetLanguagesTable() As DataTable
    Dim dt = New DataTable
    dt.TableName = DT_LAN

    dt.Columns.Add(New DataColumn(DF_LAN_ID, GetType(Integer)))
    dt.Columns.Add(New DataColumn(DF_LAN_LOC, GetType(String)))
    dt.Columns.Add(New DataColumn(DF_LAN_LOC_NAME, GetType(String)))

    dt.PrimaryKey = New DataColumn() {dt.Columns.Item(0)}

    Dim CIen = New Globalization.CultureInfo(DF_LAN_PRIM_LAN)
    ' CultureInfo supplies the English long name for the code, and AcceptChanges marks the seed
    ' row as unchanged.
    dt.Rows.Add(1, DF_LAN_PRIM_LAN, CIen.EnglishName)
    dt.AcceptChanges()

    Return dt
  End Function

  Private Function GetCategoriesTable() As DataTable
    Dim dt = New DataTable
    dt.TableName = DT_CAT

    dt.Columns.Add(New DataColumn(DF_CAT_ID, GetType(Integer)))
    dt.Columns.Add(New DataColumn(DF_CAT_NAME, GetType(String)))

    dt.PrimaryKey = New DataColumn() {dt.Columns.Item(0)}

    ' Category 0 is seeded so that the seeded translation row satisfies the category constraint.
    dt.Rows.Add(0, DF_CAT_INTERNAL_NAME)
    dt.AcceptChanges()
    Return dt
  End Function

  Private Function GetTranslationsTable() As DataTable
    Dim dt = New DataTable
    dt.TableName = DT_TRAN

    dt.Columns.Add(New DataColumn(DF_TRAN_CAT_ID, GetType(Integer)))
    dt.Columns.Add(New DataColumn(DF_TRAN_LAN_ID, GetType(Integer)))
    dt.Columns.Add(New DataColumn(DF_TRAN_KEY, GetType(String)))
    dt.Columns.Add(New DataColumn(DF_TRAN_TEXT, GetType(String)))

    ' Category, language and key together form the primary key, so a keyword holds one text per
    ' category and language.
    dt.PrimaryKey = New DataColumn() {dt.Columns.Item(0), dt.Columns.Item(1), dt.Columns.Item(2)}

    ' The seed row uses category 0 and language 1, which are the rows seeded in the other two
    ' tables.
    dt.Rows.Add(0, 1, DF_CAT_INTERNAL_NAME, "Internal")
    dt.AcceptChanges()

    Return dt
  End Function

End Class
