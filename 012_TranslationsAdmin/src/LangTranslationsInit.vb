Imports System.IO

''' <summary>
''' Class for initializing a new Translations DataSet instead of
''' reading already created DataSet from the resource file
''' 
''' </summary>
''' <remarks></remarks>
Public Class LangTranslationsInit
    Inherits TranslationsAdmin.LangTranslations

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal DataSetFile As String)
        MyBase.New(DataSetFile)
    End Sub

    'Save dataset back to file
    Public Function SaveToXMLFile(ByVal CreateSchema As Boolean) As Boolean
        Return SaveToXMLFile(Me._SourceFile, CreateSchema)
    End Function

    'Save Dataset to different file
    Public Function SaveToXMLFile(ByVal DataSetFile As String, ByVal CreateSchema As Boolean) As Boolean
        Try
            ' Writes only when something changed or the target file is missing, so saving
            ' unchanged data over an existing file does nothing.
            If Me.DataChanged Or Not IO.File.Exists(DataSetFile) Then
                Dim mode As XmlWriteMode = XmlWriteMode.IgnoreSchema
                If CreateSchema Then mode = XmlWriteMode.WriteSchema

                ' If WriteXml throws, the exception reaches the caller and neither the change flag nor the
                ' source file is touched, so a later save retries.
                Dataset.WriteXml(DataSetFile, mode)
                ' The flag is cleared and the source file switched only after a successful write,
                ' so the one-argument save then targets this new file.
                Me._DataChanged = False
                Me._SourceFile = DataSetFile
                Return True
            Else
                ' False here means only "nothing to do"; a failed write throws instead, so callers
                ' can tell the two apart.
                Return False    'no need to write, file already exist and no date changed
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    'Add new language to the dataset
    'Returns False if language already exist or if Add fails
    Public Function AddLanguage(ByVal LangLocal As String, ByVal LangLong As String) As Boolean

        If Me.Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        'If language already exist return false
        If (From L As DataRow In Me.Dataset.Tables(DT_LAN) _
            Where L.Field(Of String)("LocalName") = LangLocal.ToUpper()).Count > 0 Then
            ' LocalName is stored uppercased and compared to the uppercased input, so "de" and
            ' "DE" count as the same language.
            Return False
        Else
            'get max. id
            Dim maxid As Integer = (From L As DataRow In Me.Dataset.Tables(DT_LAN) Select L.Field(Of Integer)("LangID")).Max()

            'If not there, add
            Me.Dataset.Tables(DT_LAN).Rows.Add(New Object() _
                                                {maxid + 1, LangLocal.ToUpper(), LangLong})
            ' The new LangID is the current maximum plus one, e.g. IDs 1, 2, 5 give 6; Max throws
            ' on an empty language table, so at least one language must exist.
            Me._DataChanged = True
            Return True
        End If

    End Function

    'Add a new category to the dataset
    'Returns false if category already exist or add fails
    Public Function AddCategory(ByVal CatName As String) As Boolean

        If Me.Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        'If category already exist return false
        If (From L As DataRow In Me.Dataset.Tables(DT_CAT) _
            Where L.Field(Of String)("CategoryName") = CatName.ToUpper()).Count > 0 Then
            ' Category names are uppercased both when stored and when compared, the same as
            ' language names.
            Return False
        Else
            'get max. id
            Dim maxid As Integer = (From L As DataRow In Me.Dataset.Tables(DT_CAT) Select L.Field(Of Integer)(DF_CAT_ID)).Max()

            'If not there just add
            Me.Dataset.Tables(DT_CAT).Rows.Add(New Object() _
                                                {maxid + 1, CatName.ToUpper()})
            ' The new category ID is max plus one, as for languages; an empty category table makes
            ' Max throw.
            Me._DataChanged = True
            Return True
        End If

    End Function

    'Add a new category translation for new language
    'Returns false if category already exist or add fails
    Public Function AddCategoryTranslation(ByVal CatName As String, ByVal LangLocal As String, ByVal Value As String) As Boolean
        ' Without the flag an existing category translation is never replaced.
        Return AddCategoryTranslation(CatName, LangLocal, Value, False)
    End Function

    'Add a new category translation for new language
    'Returns false if category already exist or add fails
    'overwrite translation if it exist and overwrite flag is set
    Public Function AddCategoryTranslation(ByVal CatName As String, ByVal LangLocal As String, ByVal Value As String, ByVal Overwrite As Boolean) As Boolean

        If Me.Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        ' Category translations are rows with CategoryID 0 and the uppercased category name as
        ' Keyword.
        Dim catInd As Integer = Me.CategoryIndex(CatName)
        Dim LangInd As Integer = Me.LanguageIndex(LangLocal)

        'check category and language exist
        If catInd < 0 Or LangInd <= 0 Then

            ' Only a negative category index or a language index of 0 or less is rejected here.
            Return False

        Else

            'check  translation exist
            Dim rows As EnumerableRowCollection(Of DataRow) = From L As DataRow In Me.Dataset.Tables(DT_TRAN) _
                                                                    Where L.Field(Of Integer)("CategoryID") = 0 _
                                                                        And L.Field(Of Integer)("LangID") = LangInd _
                                                                        And L.Field(Of String)("Keyword") = CatName.ToUpper()

            'Update if updating allowed else return false
            If rows.Count > 0 Then
                If Overwrite Then
                    ' Only the first matching row is updated; any further duplicates keep their
                    ' old text.
                    rows(0)(DF_TRAN_TEXT) = Value
                    Me._DataChanged = True
                    Return True
                Else
                    Return False
                End If
            Else
                ' Values follow the table's column order: CategoryID, LangID, Keyword, text.
                Me.Dataset.Tables(DT_TRAN).Rows.Add(New Object() _
                                                {0, LangInd, CatName.ToUpper(), Value})
                Me._DataChanged = True
                Return True
            End If
        End If

    End Function

    'Add a new translation for new language
    'Returns false if translation already exist or add fails
    Public Function AddTranslation(ByVal CatName As String, ByVal LangLocal As String, ByVal Key As String, ByVal Value As String) As Boolean
        Return AddTranslation(CatName, LangLocal, Key, Value, False)
    End Function

    'Add a new translation for new category and/or language
    'Returns false if translation already exist or add fails
    'overwrite translation if it exist and overwrite flag is set
    Public Function AddTranslation(ByVal CatName As String, ByVal LangLocal As String, ByVal Key As String, ByVal Value As String, ByVal Overwrite As Boolean) As Boolean

        If Me.Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        ' Category 0 is rejected below, so ordinary texts never share CategoryID 0 with
        ' category-name rows.
        Dim catInd As Integer = Me.CategoryIndex(CatName)
        Dim langInd As Integer = Me.LanguageIndex(LangLocal)

        'check category and language exist
        If catInd <= 0 Or langInd <= 0 Then
            ' Unlike category names, Key is neither uppercased when stored nor when compared.
            Return False
        Else

            'check  translation exist
            Dim rows As EnumerableRowCollection(Of DataRow) = From L As DataRow In Me.Dataset.Tables(DT_TRAN) _
                                                                    Where L.Field(Of Integer)("CategoryID") = catInd _
                                                                        And L.Field(Of Integer)("LangID") = langInd _
                                                                        And L.Field(Of String)("Keyword") = Key

            'Update if updating allowed else return false
            If rows.Count > 0 Then
                If Overwrite Then
                    rows(0)(DF_TRAN_TEXT) = Value
                    Me._DataChanged = True
                    Return True
                Else
                    Return False
                End If
            Else
                ' Same column order as category translations: CategoryID, LangID, Keyword, text.
                Me.Dataset.Tables(DT_TRAN).Rows.Add(New Object() _
                                                {catInd, langInd, Key, Value})
                Me._DataChanged = True
                Return True
            End If
        End If

    End Function

    'Create and return new datatable (empty) of translationkeys for specific category and all language
    Private Function GetCatTranslationsTable(ByVal Cat As String, ByVal LangList As List(Of String)) As DataTable
        ' Builds an empty table named after the category: first the key column, then one column
        ' per language in list order.
        Dim dt As New DataTable
        Dim col As DataColumn
        dt.TableName = Cat

        'add key coloumn
        col = New DataColumn(DF_TRAN_KEY, GetType(String))
        dt.Columns.Add(col)

        'namne of column is language
        For Each item As String In LangList
            ' A language appearing twice in LangList throws here, because column names must be
            ' unique.
            col = New DataColumn(item, GetType(String))
            dt.Columns.Add(col)
        Next
        'Primary key (key)
        dt.PrimaryKey = {dt.Columns(0)}

        ' The new table has no rows, so there is nothing pending to accept.
        dt.AcceptChanges()

        Return dt
    End Function
End Class
