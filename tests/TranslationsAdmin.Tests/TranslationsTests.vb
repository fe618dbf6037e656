Public Class TranslationsTests
    Private Shared ReadOnly DataPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")

    ''' <summary>A private copy of the shipped Translations.xml, as the program opens it.</summary>
    Private Shared Function OpenCopy() As LangTranslationsEdit
        Dim file As String = Path.Combine(Path.GetTempPath(), "TransAdmin_" & Guid.NewGuid().ToString("N") & ".xml")
        IO.File.Copy(Path.Combine(DataPath, "Translations.xml"), file)
        Return New LangTranslationsEdit(file)
    End Function

    <Fact>
    Public Sub EditedTranslationIsSavedAndReadBack()
        Dim t As LangTranslationsEdit = OpenCopy()
        ' What the window does when a DE cell is edited (CellEditFinished) and Save is pressed.
        Assert.True(t.AddTranslation("GENERAL", "DE", "MsgNotFound", "Datei nicht gefunden.", True))
        Assert.True(t.SaveToXMLFile(True))

        Dim reread As New LangTranslationsEdit(t.SourceFile)
        Dim row = reread.GetTranslationList(reread.LanguageIndex("EN"), reread.LanguageIndex("DE"), "GENERAL").Single(Function(r) r.Key = "MsgNotFound")
        Assert.Equal("File not found.", row.TranslationPrim)
        Assert.Equal("Datei nicht gefunden.", row.TranslationSec)
        Assert.False(reread.DataChanged)
    End Sub

    <Fact>
    Public Sub ExportedWorkbookMergesBack()
        Dim t As LangTranslationsEdit = OpenCopy()
        Dim ds As DataSet = t.GetTranslationDataSet("GENERAL", t.GetLanguages())
        ds.Tables("GENERAL").Rows.Find("BtnCancel")("DE") = "Abbruch"
        ds.Tables("GENERAL").Rows.Add("MsgHello", "Hello", "Hallo")
        Dim xlsx As String = Path.ChangeExtension(t.SourceFile, ".xlsx")
        Assert.True(CreateExcelFile.CreateExcelDocument(ds, xlsx))

        Dim imported As DataSet = ImportExport.ImportExcelFileToDataset(xlsx, 1, 2)
        Assert.True(ImportExport.MergeImportToTranslations(t, imported, True))

        Assert.Equal("Abbruch", t.GetTranslation("GENERAL", "DE", "BtnCancel"))
        Assert.Equal("Hello", t.GetTranslation("GENERAL", "EN", "MsgHello"))
        Assert.Equal("Hallo", t.GetTranslation("GENERAL", "DE", "MsgHello"))
        Assert.Equal("Cancel", t.GetTranslation("GENERAL", "EN", "BtnCancel"))
    End Sub

    <Fact>
    Public Sub EmptyCellsOfAWorkbookMadeElsewhereAreSkipped()
        ' Merge.xlsx is written as Excel writes (shared strings; the empty DE cell of MsgHello left out).
        Dim t As LangTranslationsEdit = OpenCopy()
        Dim imported As DataSet = ImportExport.ImportExcelFileToDataset(Path.Combine(DataPath, "Merge.xlsx"), 1, 2)
        Assert.True(IsDBNull(imported.Tables("GENERAL").Rows(1)("DE")))

        Assert.True(ImportExport.MergeImportToTranslations(t, imported, True))
        Assert.Equal("Abbruch", t.GetTranslation("GENERAL", "DE", "BtnCancel"))
        Assert.Equal("Hello", t.GetTranslation("GENERAL", "EN", "MsgHello"))
        Assert.False(t.HasTranslationKey("GENERAL", "DE", "MsgHello"))
    End Sub

    <Fact>
    Public Sub ImportRefusesADataRowNotBelowTheHeader()
        Assert.Throws(Of ArgumentException)(Sub() ImportExport.ImportExcelFileToDataset(Path.Combine(DataPath, "Merge.xlsx"), 2, 2))
    End Sub

    <Fact>
    Public Sub NewCategoryMustBeGivenAndUnknown()
        Dim t As LangTranslationsEdit = OpenCopy()
        Dim msg As String = ""
        Assert.False(t.ValidCategory("", msg))
        Assert.Equal("Category is required", msg)
        Assert.False(t.ValidCategory("general", msg))
        Assert.Equal("Kategorie ist schon vorhanden.", msg)
        Assert.True(t.ValidCategory("TOOLS", msg))
        Assert.Equal("", msg)
    End Sub

    <Fact>
    Public Sub NewKeyMustBeGivenAndUnusedInTheCategory()
        Dim t As LangTranslationsEdit = OpenCopy()
        Dim msg As String = "unchanged"
        Assert.False(t.ValidKey("", "GENERAL", msg))
        Assert.Equal("unchanged", msg)
        Assert.False(t.ValidKey("BtnOK", "GENERAL", msg))
        Assert.Equal("Schlüssel BtnOK existiert bereits.", msg)
        Assert.True(t.ValidKey("BtnOK", "INTERN", msg))
    End Sub
End Class
