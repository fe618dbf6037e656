' Adds editing operations on top of the inherited translation DataSet, which holds a language
' table, a category table and a translation table whose rows are addressed by CategoryID, LangID
' and keyword. Public methods take locale names and category names and resolve them to integer IDs
' through LanguageIndex and CategoryIndex. They then run LINQ queries over the translation rows.
' Deletions and edits change rows in place and set the shared _DataChanged flag; nothing here
' accepts or saves the changes. Category names double as translation keywords, which ties the
' category and translation tables together in GetTranslatedCategories and
' DeleteAllTranslationsForCategory.
Imports ValretiaFrameWork.DatasetUtil

''' <summary>
''' Edit or create translations
''' </summary>
Public Class LangTranslationsEdit
    Inherits LangTranslationsInit

    Public Sub New()
        MyBase.New()

    End Sub

    Public Sub New(DataSetFile As String)
        MyBase.New(DataSetFile)

    End Sub

    ''' <summary>
    ''' Row shape returned by the category queries; CatID and CatName come from the category table,
    ''' and Translation comes from a translation row or from the category name itself.
    ''' </summary>
    Public Class CategoryTranslated
        Property CatID As Integer
        Property CatName As String
        Property Translation As String
    End Class

    ''' <summary>
    ''' One keyword of a category; LangCount is the number of translation rows for the key when all
    ''' languages are queried, and 0 otherwise.
    ''' </summary>
    Public Class TranslationInfo
        Property Key As String
        Property Translation As String
        Property LangCount As Integer
    End Class

    ''' <summary>
    ''' Pairs a keyword's text in a primary language with its text in a secondary language, as built
    ''' by GetTranslationList.
    ''' </summary>
    Public Class TranslationPrimSec
        Property Key As String
        Property TranslationPrim As String
        Property TranslationSec As String
    End Class

#Region "Language"

    ''' <summary>
    ''' Default property, so an instance can be indexed directly by LangID to get that language's
    ''' localized name. A view filtered on the ID is built and its first row is read, so a row with
    ''' the given ID must exist.
    ''' </summary>
    Default Public ReadOnly Property LongLanguage(index As Integer) As String
        Get
            ' For index 3 the row filter reads LangID = '3', and the view is sorted by the same
            ' column.
            Dim filter As String = String.Format("{0} = '{1}'", "LangID", index.ToString())
            Dim LanList As New DataView(Dataset.Tables(DT_LAN), filter, "LangID", Data.DataViewRowState.CurrentRows)
            Return LanList(0)(DF_LAN_LOC_NAME).ToString()
        End Get
    End Property

    Public Function LanguageNameByIndex(LangLocal As String) As String
        ' Takes a locale name rather than a number. The name is turned into a LangID first, then
        ' the localized name of the matching language row is returned, or an empty string when no
        ' row has that ID.
        Dim LanId = LanguageIndex(LangLocal)

        Dim LanRowQ = From L In Dataset.Tables(DT_LAN) Where L.Field(Of Int32)("LangID") = LanId

        If LanRowQ.Count > 0 Then
            Return LanRowQ(0)(DF_LAN_LOC_NAME)
        Else
            Return ""
        End If

    End Function


    ''' <summary>
    ''' Returns locale names in table row order; GetLanguagesSorted returns the same names ordered
    ''' by value.
    ''' </summary>
    Public Function GetLanguages() As List(Of String)
        Dim retVal = (From L In Dataset.Tables(DT_LAN)
                      Select L.Field(Of String)(DF_LAN_LOC)).ToList

        Return retVal
    End Function

    Public Function GetLanguagesSorted() As List(Of String)
        Dim retVal = (From L In Dataset.Tables(DT_LAN)
                      Order By L.Field(Of String)(DF_LAN_LOC)
                      Select L.Field(Of String)(DF_LAN_LOC)).ToList

        Return retVal
    End Function

    ''' <summary>
    ''' Validate language
    ''' </summary>
    Public Function ValidLanguage(ByRef Language As String, ByRef LangDisplayName As String, ByRef errorMessage As String) As Boolean
        LangDisplayName = ""
        Try
            ' Constructing a CultureInfo both tests the name and normalizes it, so an input like
            ' de-de comes back in Language as de-DE and LangDisplayName receives the culture's
            ' display name. A name the framework rejects throws and lands in the catch with the
            ' invalid message, leaving Language as typed.
            Dim testLang = New System.Globalization.CultureInfo(Language)
            Language = testLang.Name
            LangDisplayName = testLang.DisplayName
            ' A positive index means the language is already in the table, which makes the name
            ' invalid for adding; errorMessage is cleared only on success.
            If LanguageIndex(Language) > 0 Then
                errorMessage = String.Format("Sprache {0} existiert bereits.", Language)
                Return False
            Else
                errorMessage = ""
                Return True
            End If

        Catch ex As Exception
            errorMessage = String.Format("Sprache {0} ungültig.", Language)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Delete a language
    ''' </summary>
    Public Function DelLanguage(LangLocal As String) As Boolean
        ' Deletes only the language row; translation rows carrying its LangID stay until
        ' DeleteAllTranslationsForLanguage removes them. An ID of zero or below is treated as not
        ' found.
        If Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If
        Dim LangID = LanguageIndex(LangLocal)
        If LangID <= 0 Then Return False

        Dim LanRowQ = From L In Dataset.Tables(DT_LAN)
                      Where L.Field(Of Int32)("LangID") = LangID

        If LanRowQ.Count > 0 Then
            ' Delete marks the row as deleted, or removes it outright if it was newly added, so
            ' the change shows in the DataSet's change tracking; _DataChanged records that an edit
            ' happened.
            LanRowQ.ElementAt(0).Delete()
            _DataChanged = True
            Return True
        Else
            Return False
        End If

    End Function

#End Region

#Region "Categories"
    ''' <summary>
    ''' Lists categories with a non-negative CatID. Translation repeats the category name, so the
    ''' result has the same shape as GetTranslatedCategories without any language lookup.
    ''' </summary>
    Public Function GetCategories() As List(Of CategoryTranslated)
        Dim retVal = (From cat In Dataset.Tables(DT_CAT)
                      Where cat.Field(Of Int32)(DF_CAT_ID) >= 0
                      Select New CategoryTranslated With {
                           .CatID = cat.Field(Of Int32)(DF_CAT_ID),
                           .CatName = cat.Field(Of String)(DF_CAT_NAME),
                           .Translation = cat.Field(Of String)(DF_CAT_NAME)}).ToList

        Return retVal
    End Function

    Public Function GetTranslatedCategories(LangId As Integer) As List(Of CategoryTranslated)
        ' Inner join of category name to translation keyword: only categories whose name has a
        ' translation row in LangId appear, and each matching translation row yields one entry.
        Dim retVal = From cat In Dataset.Tables(DT_CAT)
                        Join trans In Dataset.Tables(DT_TRAN)
                        On cat.Field(Of String)(DF_CAT_NAME) Equals trans.Field(Of String)(DF_TRAN_KEY)
                        Where trans.Field(Of Int32)("LangID") = LangId And cat.Field(Of Int32)("CatID") >= 0
                        Select New CategoryTranslated With {
                            .CatID = cat.Field(Of Int32)(DF_CAT_ID),
                            .CatName = cat.Field(Of String)(DF_CAT_NAME),
                            .Translation = trans.Field(Of String)(DF_TRAN_TEXT)}

        Return retVal.ToList()
    End Function

    ''' <summary>
    ''' validate category
    ''' </summary>
    Public Function ValidCategory(CategoryName As String, ByRef errorMessage As String) As Boolean
        ' An empty name fails before the lookup. A non-negative CategoryIndex means the name is
        ' taken, and any exception from the lookup is reported as an invalid category.
        If CategoryName.Length = 0 Then
            errorMessage = "Category is required"
            Return False
        End If
        Try
            If CategoryIndex(CategoryName) >= 0 Then
                errorMessage = "Kategorie ist schon vorhanden."
                Return False
            Else
                errorMessage = ""
                Return True
            End If

        Catch ex As Exception
            errorMessage = "Not a valid category"
            Return False
        End Try

    End Function

    Public Function DelCategory(CatName As String) As Boolean
        If Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        ' Removes only the category row, like DelLanguage; its translation rows and the
        ' translations of its name are removed by DeleteAllTranslationsForCategory. IDs of zero or
        ' below are rejected.
        Dim CatID = CategoryIndex(CatName)
        If CatID <= 0 Then Return False

        Dim CatRowQ = From CAT In Dataset.Tables(DT_CAT)
                      Where CAT.Field(Of Int32)("CatID") = CatID

        If CatRowQ.Count > 0 Then
            CatRowQ.ElementAt(0).Delete()
            _DataChanged = True
            Return True
        Else
            Return False
        End If

    End Function

#End Region

#Region "Translations"

    ''' <summary>
    ''' Number of translation rows in the category across all languages; an unknown category
    ''' (negative index) gives 0.
    ''' </summary>
    Public ReadOnly Property TranslationCountByCategory(CatName As String) As Integer
        Get
            Dim CatId = CategoryIndex(CatName)
            If CatId < 0 Then Return 0

            Dim TranRowQ = From trans In Dataset.Tables(DT_TRAN)
                            Where trans.Field(Of Int32)("CategoryID") = CatId


            Return TranRowQ.Count
        End Get

    End Property

    ''' <summary>
    ''' Number of translation rows for the language across all categories; a negative index gives 0.
    ''' </summary>
    Public ReadOnly Property TranslationCountByLanguage(LanName As String) As Integer
        Get
            Dim LangID = LanguageIndex(LanName)
            If LangID < 0 Then Return 0

            Dim TranRowQ = From trans In Dataset.Tables(DT_TRAN)
                            Where trans.Field(Of Int32)("LangID") = LangID


            Return TranRowQ.Count
        End Get

    End Property

    ''' <summary>
    ''' Deletes the row for one key in one category and one language, removing the first match.
    ''' Returns False when either name resolves to zero or below, or when no row matches.
    ''' </summary>
    Public Function DeleteTranslation(CatName As String, LangLocal As String, Key As String) As Boolean
        If Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If
        Dim CatID = CategoryIndex(CatName)
        Dim LangID = LanguageIndex(LangLocal)
        If CatID <= 0 Or LangID <= 0 Then Return False

        Dim TranRowQ = From trans In Dataset.Tables(DT_TRAN)
                       Where trans.Field(Of Int32)("CategoryID") = CatID _
                       And trans.Field(Of Int32)("LangID") = LangID _
                       And trans.Field(Of String)("Keyword") = Key

        If TranRowQ.Count > 0 Then
            TranRowQ.ElementAt(0).Delete()
            _DataChanged = True
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Deletes the key's rows in every language of the category, walking the matches from the last
    ''' index down to the first. True means at least one row matched.
    ''' </summary>
    Public Function DeleteTranslation(CatName As String, Key As String) As Boolean
        If Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If
        Dim CatID = CategoryIndex(CatName)
        If CatID <= 0 Then Return False

        Dim TranRowQ = From trans In Dataset.Tables(DT_TRAN)
                       Where trans.Field(Of Int32)("CategoryID") = CatID _
                       And trans.Field(Of String)("Keyword") = Key

        If TranRowQ.Count > 0 Then
            For iRow As Integer = TranRowQ.Count - 1 To 0 Step -1
                TranRowQ.ElementAt(iRow).Delete()
            Next
            _DataChanged = True

            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns True whenever the language resolves, even with no rows to delete; _DataChanged is
    ''' set only when a row is actually deleted.
    ''' </summary>
    Public Function DeleteAllTranslationsForLanguage(LangLocal As String) As Boolean
        If Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If
        Dim LangID = LanguageIndex(LangLocal)
        If LangID <= 0 Then Return False

        Dim TranRowQ = From trans In Dataset.Tables(DT_TRAN)
                       Where trans.Field(Of Int32)("LangID") = LangID

        For iRow = TranRowQ.Count - 1 To 0 Step -1
            TranRowQ.ElementAt(iRow).Delete()
            _DataChanged = True
        Next

        Return True

    End Function

    Public Function DeleteAllTranslationsForCategory(CategoryName As String) As Boolean
        If Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If
        ' Deletes in two passes. The first pass removes every translation row in the category. The
        ' second removes every row, in any category and language, whose keyword equals the
        ' category name, since those rows hold the translations of the category name itself.
        Dim CatId = CategoryIndex(CategoryName)
        If CatId <= 0 Then Return False

        Dim TranRowQ = From trans In Dataset.Tables(DT_TRAN)
                       Where trans.Field(Of Int32)("CategoryID") = CatId

        For iRow = TranRowQ.Count - 1 To 0 Step -1
            TranRowQ.ElementAt(iRow).Delete()
            _DataChanged = True
        Next

        TranRowQ = From trans In Dataset.Tables(DT_TRAN)
                       Where trans.Field(Of String)("Keyword") = CategoryName

        For iRow = TranRowQ.Count - 1 To 0 Step -1
            TranRowQ.ElementAt(iRow).Delete()
            _DataChanged = True
        Next

        Return True

    End Function

    ''' <summary>
    ''' LangID 0 asks for all languages. An unknown category yields Nothing rather than an empty
    ''' list, so callers must test for it.
    ''' </summary>
    Public Function GetTranslationKeyInfo(LangID As Integer, CatName As String) As List(Of TranslationInfo)
        If Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If
        Dim CatID = CategoryIndex(CatName)
        If CatID < 0 Then Return Nothing

        If LangID = 0 Then
            ' Groups the category's rows by keyword, giving one entry per distinct key. Example:
            ' key Save with rows in two languages gives LangCount 2 and the text of whichever of
            ' the two comes first in table order.
            Dim tranInfo = From trans In Dataset.Tables(DT_TRAN)
                       Where trans.Field(Of Int32)("CategoryID") = CatID
                       Group By trKey = trans.Field(Of String)(DF_TRAN_KEY) Into List = Group
                       Select New TranslationInfo With {.Key = trKey,
                                                        .LangCount = List.Count,
                                                        .Translation = List.First.Field(Of String)(DF_TRAN_TEXT)}
            Return tranInfo.ToList
        Else
            ' For a specific language, that language's rows are returned one to one, with
            ' LangCount fixed at 0.
            Dim retVal = From trans In Dataset.Tables(DT_TRAN)
                       Where trans.Field(Of Int32)("CategoryID") = CatID _
                       And trans.Field(Of Int32)("LangID") = LangID
                       Select New TranslationInfo With {.Key = trans.Field(Of String)(DF_TRAN_KEY),
                                                        .LangCount = 0,
                                                        .Translation = trans.Field(Of String)(DF_TRAN_TEXT)}

            Return retVal.ToList
        End If

    End Function

    ''' <summary>
    ''' True when a row exists for this exact combination of category, language and keyword.
    ''' </summary>
    Public Function HasTranslationKey(CatName As String, Lang As String, Key As String) As Boolean
        If Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If
        Dim CatID = CategoryIndex(CatName)
        Dim LangID = LanguageIndex(Lang)
        If CatID < 0 And LangID <= 0 Then Return False

        Dim TranRowQ = From trans In Dataset.Tables(DT_TRAN)
                       Where trans.Field(Of Int32)("CategoryID") = CatID _
                       And trans.Field(Of Int32)("LangID") = LangID _
                       And trans.Field(Of String)("Keyword") = Key

        Return TranRowQ.Count > 0

    End Function

    ''' <summary>
    ''' Counts the key's rows across all languages of the category, which is how many languages
    ''' translate it. ValidKey, AddKey and DelKey use this count to detect an existing key.
    ''' </summary>
    Public Function TranslationCountByKey(CatName As String, Key As String) As Integer
        If Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If
        Dim CatID = CategoryIndex(CatName)
        If CatID < 0 Then Return 0

        Return (From trans In Dataset.Tables(DT_TRAN)
                Where trans.Field(Of Int32)("CategoryID") = CatID _
                And trans.Field(Of String)("Keyword") = Key).Count

    End Function

    Public Function GetTranslationList(LangID1 As Integer, LangID2 As Integer, CatName As String) As List(Of TranslationPrimSec)
        If Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If
        ' As in GetTranslationKeyInfo, an unknown category yields Nothing.
        Dim CatID = CategoryIndex(CatName)
        If CatID < 0 Then Return Nothing

        ' Left outer join by keyword: every LangID1 row of the category appears, paired with the
        ' LangID2 row of the same key. Keys without a LangID2 row get an empty TranslationSec, and
        ' keys present only in LangID2 are left out. Example: de has Save and Open, en has only
        ' Save; the result is Save with both texts and Open with an empty secondary text.
        Dim retVal = From trans1 In Dataset.Tables(DT_TRAN)
                        Where trans1.Field(Of Int32)("CategoryID") = CatID _
                        And trans1.Field(Of Int32)("LangID") = LangID1
                  Group Join trans2 In (From transX In Dataset.Tables(DT_TRAN)
                        Where transX.Field(Of Int32)("CategoryID") = CatID _
                        And transX.Field(Of Int32)("LangID") = LangID2)
                 On trans1.Field(Of String)(DF_TRAN_KEY) Equals trans2.Field(Of String)(DF_TRAN_KEY) Into list = Group
               From subTrans In list.DefaultIfEmpty()
               Select New TranslationPrimSec With {.Key = trans1.Field(Of String)(DF_TRAN_KEY),
                                                   .TranslationPrim = trans1.Field(Of String)(DF_TRAN_TEXT),
                                                   .TranslationSec = If(subTrans Is Nothing, String.Empty, subTrans.Field(Of String)(DF_TRAN_TEXT))}

        Return retVal.ToList

    End Function

    ''' <summary>
    ''' Get the category translations as dataset or only for one category
    ''' </summary>
    Public Function GetTranslationDataSet(CategoryName As String, Languages As List(Of String)) As DataSet
        If Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If
        Dim retDS As New DataSet
        Dim dtCat As DataTable

        Dim listCats As New List(Of String)
        ' A null or empty CategoryName exports every category from GetCategories; otherwise only
        ' the named one is exported. Each category becomes one table, named after it, inside the
        ' returned DataSet.
        If String.IsNullOrEmpty(CategoryName) Then
            For Each cat In GetCategories()
                listCats.Add(cat.CatName)
            Next
        Else
            listCats.Add(CategoryName)

        End If

        For Each CatName In listCats

            'First create a DataTable for the category
            dtCat = GetCatTranslationsTable(CatName, Languages)
            retDS.Tables.Add(dtCat)

            Dim CatID = CategoryIndex(CatName)

            Dim langIds As New List(Of Integer)
            For Each L In Languages
                langIds.Add(LanguageIndex(L))
            Next

            'Now add the translations
            Dim transKeyInfo = GetTranslationKeyInfo(0, CatName)
            Dim DR As DataRow

            For Each tranKey In transKeyInfo
                DR = dtCat.Rows.Add(tranKey.Key)
                For i = 0 To langIds.Count - 1
                    ' Column 0 holds the key, so language i of the Languages list sits in column i
                    ' + 1, matching the column order built in GetCatTranslationsTable. Each cell's
                    ' text comes from GetTranslation by locale name.
                    DR(i + 1) = GetTranslation(CatName, Languages(i), tranKey.Key)
                Next
            Next

        Next

        Return retDS

    End Function

    Public Function ValidKey(TransKey As String, CurCat As String, ByRef errorMessage As String) As Boolean
        ' An empty key or category returns False without touching errorMessage, and so does an
        ' exception during the count; only the two outcomes of the count set it.
        If String.IsNullOrEmpty(TransKey) = True Or String.IsNullOrEmpty(CurCat) = True Then Return False

        Try
            If TranslationCountByKey(CurCat, TransKey) > 0 Then
                errorMessage = String.Format("Schlüssel {0} existiert bereits.", TransKey)
                Return False
            Else
                errorMessage = ""
                Return True
            End If

        Catch ex As Exception
            Return False

        End Try

    End Function

    Public Sub AddKey(Category As String, Lang As String, Key As String, PrimText As String)
        ' A key can be created only while no language of the category has it; otherwise a modal
        ' message box is shown and nothing is added. Adding further languages for an existing key
        ' has to go through AddTranslation directly.
        If TranslationCountByKey(Category, Key) <> 0 Then
            MsgBox(String.Format("Schüssel {0} existiert schon in {1}.", Key, Category))
            Return
        End If
        AddTranslation(Category, Lang, Key, PrimText)
    End Sub

    ''' <summary>
    ''' Rename the key of all translations in the category and replace the text of the given language
    ''' </summary>
    Public Function ChangeKey(Category As String, Lang As String, OldKey As String, OldPrimText As String, NewKey As String, NewPrimText As String) As Boolean
        ' Renames OldKey to NewKey on every language row of the category but replaces the text
        ' only on the row for Lang. Example: Save exists in de and en and Lang is de; both rows
        ' get the new key, and only the de row gets NewPrimText. NewKey is not checked against
        ' existing keys here; ValidKey performs that test.
        Dim CateID = CategoryIndex(Category)
        Dim LangID = LanguageIndex(Lang)
        If CateID < 0 Or LangID <= 0 Then Return False
        Dim TranRowQ = From trans In Dataset.Tables(DT_TRAN)
                       Where trans.Field(Of Int32)("CategoryID") = CateID _
                       And trans.Field(Of String)("Keyword") = OldKey

        ' Returns True as soon as any row had OldKey, even if none of those rows belonged to Lang.
        If TranRowQ.Count > 0 Then
            'if there is at least one translation change it
            For Each Row In TranRowQ
                If Row("LangID") = LangID Then
                    Row(DF_TRAN_TEXT) = NewPrimText
                End If
                Row(DF_TRAN_KEY) = NewKey

            Next
            _DataChanged = True
            Return True
        Else
            Return False
        End If

    End Function

    Public Sub DelKey(Category As String, Lang As String, Key As String)
        Dim CateID = CategoryIndex(Category)
        ' Requires a category ID above zero.
        If CateID <= 0 Then Return
        ' Without a language, every translation of the key is removed after a Yes/No confirmation
        ' that shows the count. With a language, only that one row is removed, and only if it
        ' exists.
        If String.IsNullOrEmpty(Lang) Then
            'Lang not given so delete all translations for the key
            Dim count = TranslationCountByKey(Category, Key)
            If count = 0 Then
                Return
            Else
                If MsgBox(String.Format("Alle {0} Übersetzungen für Schüssel {1} löschen?", count, Key),
                  MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    DeleteTranslation(Category, Key)
                Else
                    Return
                End If
            End If
        Else
            'Lang given so check if the translation for the key and the language exists and delete
            Dim LangID = LanguageIndex(Lang)
            If LangID <= 0 Then Return
            If HasTranslationKey(Category, Lang, Key) Then
                DeleteTranslation(Category, Lang, Key)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Create the initial translation datatable
    ''' </summary>
    Private Function GetCatTranslationsTable(Cat As String, LangList As List(Of String)) As DataTable
        ' Builds an empty table with a string key column followed by one string column per locale
        ' name, in list order. Column names must be distinct, since the column collection rejects
        ' duplicates. The key column becomes the primary key, so adding a duplicate key later
        ' throws.
        Dim DT = New DataTable
        DT.TableName = Cat

        DT.Columns.Add(New Data.DataColumn(DF_TRAN_KEY, GetType(System.String)))
        For Each L As String In LangList
            DT.Columns.Add(New Data.DataColumn(L, GetType(System.String)))
        Next

        ' Make the key column the primary key column.
        Dim PrimaryKeyColumns(0) As DataColumn
        PrimaryKeyColumns(0) = DT.Columns(0)
        DT.PrimaryKey = PrimaryKeyColumns

        DT.AcceptChanges()
        Return DT
    End Function

#End Region

End Class
