Imports VALRETIA.Office
Imports System.IO

Module ImportExport

    'Function to save translations of the DataSet to Excel File
    'One worksheet per category
    'at first worksheet LangIDs + LocalNames and 
    'the other worksheets (one per Cat) LangID and all translations for the actual Language
    Public Function SaveDatasetToExcelFile(ByVal DS As DataSet, ByVal Filename As String) As Boolean
        ' One worksheet per category; the first sheet holds the language IDs and local names.
        Return Excel.CreateExcelFile.CreateExcelDocument(DS, Filename)
    End Function

    'Function to import an Excel File to a DataSet 
    'First sheet must be LanguageID + LocalName
    'it is expected that Excel Data starts after the set header row 
    'with the index of DataRow
    'Returns Dataset
    Public Function ImportExcelFileToDataset(ByVal Filename As String, ByVal HeaderRow As Integer, ByVal DataRow As Integer) As System.Data.DataSet

        ' Row numbers start at 1 and data must come after the header, e.g. header 1 and data 2.
        If DataRow <= 0 Then
            Throw New ArgumentException("DataRow must be greater than 0")
        End If

        If HeaderRow <= 0 Then
            Throw New ArgumentException("HeaderRow must be greater than 0")
        End If

        If DataRow <= HeaderRow Then
            Throw New ArgumentException("DataRow must be greater than HeaderRow ")
        End If


        Return Excel.ImportExcelFile.ImportExcelDocument(Filename, HeaderRow, DataRow)

    End Function

    'Function to add/update content of Dataset to translations
    'if logical dataset file is loaded
    'Returns True data changed false if no change
    Public Function MergeImportToTranslations(ByVal T As LangTranslationsEdit, ByVal ImportDS As System.Data.DataSet, ByVal OverwriteTranslations As Boolean) As Boolean
        Dim DataUpdated As Boolean = False

        'for each table in the Dataset add the content to translations
        For Each table As DataTable In ImportDS.Tables
            'check if table.tablename = (category) exists in the translations
            'if not finding category do nothing with the table / data
            Dim CatIdx As Integer = T.CategoryIndex(table.TableName)
            If CatIdx >= 0 Then
                'check language availability
                For i As Integer = 0 To table.Columns.Count - 1
                    'skip id column
                    If i > 0 Then
                        ' Column 0 holds the key; all later column names are treated as language
                        ' local names.
                        If T.LanguageIndex(table.Columns(i).ColumnName) <= 0 Then
                            If MsgBox("New Language: " & table.Columns(i).ColumnName & ". Add??", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                ' The column name is used as both local and long name. A declined
                                ' language makes every AddTranslation for that column return
                                ' False.
                                T.AddLanguage(table.Columns(i).ColumnName, table.Columns(i).ColumnName)
                                DataUpdated = True
                            End If
                        End If
                    End If
                Next
                For Each row As DataRow In table.Rows
                    For i As Integer = 1 To table.Columns.Count - 1
                        ' Empty cells are skipped, so an import never clears an existing text.
                        If Not String.IsNullOrEmpty(row(i).ToString()) Then
                            ' The table name is the category and row(0) the key. An existing text
                            ' is replaced only when OverwriteTranslations is set.
                            ' Rows of the internal category (ID 0) are the category names.
                            If If(CatIdx = 0,
                                  T.AddCategoryTranslation(row(0), table.Columns(i).ColumnName, row(i), OverwriteTranslations),
                                  T.AddTranslation(table.TableName, table.Columns(i).ColumnName, row(0), row(i), OverwriteTranslations)) Then
                                DataUpdated = True
                            End If
                        End If
                    Next
                Next
            Else
                ' An unknown category is reported only when its table has rows; empty tables are
                ' ignored silently.
                If table.Rows.Count > 0 Then
                    MsgBox("Category unknown: " & table.TableName)
                End If
            End If
        Next
        ' True also when only a new language was added, even if no text changed.
        Return DataUpdated
    End Function

End Module
