''' <summary>
''' Tests of the translation table editor (LangTranslationsEdit), its admin window and the Excel
''' export and import round trip. Every test works on a fresh temporary copy of the shipped
''' Translations.xml, so edits and saves never touch the data folder or another test. Window tests
''' build a working folder through OpenForm and point the process's current directory at it, which
''' is where the window finds Preferences\Translations.xml. Message boxes are answered through
''' Answering, and their texts collect in _Messages so the tests can assert on the questions asked.
''' </summary>
Public Class TranslationsTests
    Private Shared ReadOnly DataPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")

    ''' <summary>A private copy of the shipped Translations.xml, as the program opens it.</summary>
    Private Shared Function OpenCopy() As LangTranslationsEdit
        ' The "N" format gives 32 hex digits with no hyphens, so each copy has its own name. The
        ' working folder and the workbook paths are later derived from SourceFile.
        Dim file As String = Path.Combine(Path.GetTempPath(), "TransAdmin_" & Guid.NewGuid().ToString("N") & ".xml")
        IO.File.Copy(Path.Combine(DataPath, "Translations.xml"), file)
        Return New LangTranslationsEdit(file)
    End Function

    ''' <summary>
    ''' Texts of every message box answered in a test, including those shown while the window opens.
    ''' The list starts empty for each test because xUnit creates a new instance per test.
    ''' </summary>
    Private ReadOnly _Messages As New List(Of String)

    ''' <summary>
    ''' The window as started in a working folder whose Preferences\Translations.xml is the shipped
    ''' table with language IT (ID 3) and category TOOLS added, neither with translations.
    ''' </summary>
    Private Function OpenForm() As FormTransAdmin
        Dim t As LangTranslationsEdit = OpenCopy()
        t.AddLanguage("IT", "Italian")
        t.AddCategory("TOOLS")
        ' The folder is named after the copy without its extension. The current directory is
        ' process-wide, so the relative "Preferences" paths here and in the save test resolve
        ' inside it.
        Environment.CurrentDirectory = Directory.CreateDirectory(Path.ChangeExtension(t.SourceFile, Nothing)).FullName
        ' The edited table must be written before the window is shown, since Show is where its
        ' message boxes appear and get answered OK.
        t.SaveToXMLFile(Path.Combine(Directory.CreateDirectory("Preferences").FullName, "Translations.xml"), True)
        Dim form As New FormTransAdmin()
        _Messages.AddRange(Answering(DialogResult.OK, Sub() form.Show()))
        Return form
    End Function

    ''' <summary>The language combo's entries as "name=ID", the category combo's as names.</summary>
    Private Shared Function Items(cbo As ComboBox) As String()
        ' Category entries are CategoryTranslated objects shown by CatName. Language entries are
        ' read late-bound by Name and Index, giving for example "DE=2".
        Return cbo.Items.Cast(Of Object)().Select(Function(i) If(TypeOf i Is LangTranslationsEdit.CategoryTranslated, i.CatName, i.Name & "=" & i.Index)).Cast(Of String)().ToArray()
    End Function

    <Fact>
    Public Sub LanguageBeforeAnotherIsDeletedAndTheOthersStay()
        Using form As FormTransAdmin = OpenForm()
            form.CboLang.SelectedIndex = 1 ' DE, ID 2
            _Messages.AddRange(Answering(DialogResult.Yes, Sub() form.MenuDeleteLang.PerformClick()))
            ' Exactly one question names German. After Yes, IT keeps ID 3, so the remaining
            ' languages are not renumbered.
            Assert.Single(_Messages, Function(m) m.StartsWith("Sollen die Übersetzungen für ""German"""))
            Assert.Equal({"EN=1", "IT=3"}, Items(form.CboLang))

            form.BtnSave.PerformClick()
            Dim saved As New LangTranslationsEdit(form.Translations.SourceFile)
            Assert.Equal({"EN", "IT"}, saved.GetLanguages())
            Dim shipped As LangTranslationsEdit = OpenCopy()
            ' The saved count equals the shipped count minus DE's count, so only DE's translations
            ' were dropped.
            Assert.Equal(shipped.TranslationCount - shipped.TranslationCountByLanguage("DE"), saved.TranslationCount)
        End Using
    End Sub

    <Theory>
    <InlineData(DialogResult.Yes)>
    <InlineData(DialogResult.No)>
    Public Sub CategoryAndLanguageWithoutTranslationsAreAskedForAndDeletedAfterYes(answer As DialogResult)
        Using form As FormTransAdmin = OpenForm()
            form.CboCategory.SelectedIndex = 2 ' TOOLS
            _Messages.AddRange(Answering(answer, Sub() form.MenuDeleteCat.PerformClick()))
            form.CboLang.SelectedIndex = 2 ' IT
            _Messages.AddRange(Answering(answer, Sub() form.MenuDeleteLang.PerformClick()))
            ' Each of the two deletes asks once, and each question reports zero translations.
            Assert.Equal(2, _Messages.Where(Function(m) m.Contains("(0 Übersetzungen gefunden)")).Count())

            ' No keeps the category and the language, both in the table and in the combos. Yes
            ' removes them from both.
            Dim kept As Boolean = answer = DialogResult.No
            Assert.Equal(kept, form.Translations.HasCategory("TOOLS"))
            Assert.Equal(kept, form.Translations.HasLanguage("IT"))
            Assert.Equal(kept, Items(form.CboCategory).Contains("TOOLS"))
            Assert.Equal(kept, Items(form.CboLang).Contains("IT=3"))
        End Using
    End Sub

    <Fact>
    Public Sub EditedTranslationIsSavedAndReadBack()
        Dim t As LangTranslationsEdit = OpenCopy()
        ' What the window does when a DE cell is edited (CellEditFinished) and Save is pressed.
        Assert.True(t.AddTranslation("GENERAL", "DE", "MsgNotFound", "Datei nicht gefunden.", True))
        ' The overload without a path writes back to SourceFile, which the reread below loads.
        Assert.True(t.SaveToXMLFile(True))

        Dim reread As New LangTranslationsEdit(t.SourceFile)
        ' Each row pairs the primary language (EN) with the secondary (DE) for one key.
        Dim row = reread.GetTranslationList(reread.LanguageIndex("EN"), reread.LanguageIndex("DE"), "GENERAL").Single(Function(r) r.Key = "MsgNotFound")
        Assert.Equal("File not found.", row.TranslationPrim)
        Assert.Equal("Datei nicht gefunden.", row.TranslationSec)
        ' A freshly loaded table starts with no pending changes.
        Assert.False(reread.DataChanged)
    End Sub

    <Fact>
    Public Sub ExportedWorkbookMergesBack()
        Dim t As LangTranslationsEdit = OpenCopy()
        ' Rows.Find by key only works because the key column is the table's primary key.
        Dim ds As DataSet = t.GetTranslationDataSet("GENERAL", t.GetLanguages())
        ds.Tables("GENERAL").Rows.Find("BtnCancel")("DE") = "Abbruch"
        ' The values fill the columns in order: key, EN, DE.
        ds.Tables("GENERAL").Rows.Add("MsgHello", "Hello", "Hallo")
        Dim xlsx As String = Path.ChangeExtension(t.SourceFile, ".xlsx")
        Assert.True(CreateExcelFile.CreateExcelDocument(ds, xlsx))

        ' 1 is the header row and 2 the first data row. The data row must lie below the header, or
        ' the call throws.
        Dim imported As DataSet = ImportExport.ImportExcelFileToDataset(xlsx, 1, 2)
        Assert.True(ImportExport.MergeImportToTranslations(t, imported, True))

        Assert.Equal("Abbruch", t.GetTranslation("GENERAL", "DE", "BtnCancel"))
        Assert.Equal("Hello", t.GetTranslation("GENERAL", "EN", "MsgHello"))
        Assert.Equal("Hallo", t.GetTranslation("GENERAL", "DE", "MsgHello"))
        ' The EN text that was not edited survives the merge.
        Assert.Equal("Cancel", t.GetTranslation("GENERAL", "EN", "BtnCancel"))
    End Sub

    <Fact>
    Public Sub InternalCategorySheetMergesBack()
        Dim t As LangTranslationsEdit = OpenCopy()
        Dim ds As DataSet = t.GetTranslationDataSet("INTERN", t.GetLanguages())
        ds.Tables("INTERN").Rows.Find("GENERAL")("DE") = "Allgemeines"
        Dim xlsx As String = Path.ChangeExtension(t.SourceFile, ".xlsx")
        Assert.True(CreateExcelFile.CreateExcelDocument(ds, xlsx))
        Dim merged As Boolean
        ' Merging the internal category sheet must show no message box. Answering wraps the call
        ' only to catch one if it appears.
        Assert.Empty(Answering(DialogResult.OK, Sub() merged = ImportExport.MergeImportToTranslations(t, ImportExport.ImportExcelFileToDataset(xlsx, 1, 2), True)))
        Assert.True(merged)
        Assert.Equal("Allgemeines", t.GetTranslation("INTERN", "DE", "GENERAL"))
    End Sub

    <Fact>
    Public Sub SaveThatCannotWriteIsReported()
        Using form As FormTransAdmin = OpenForm()
            ' Deleting IT marks the table changed even though IT has no translations.
            form.CboLang.SelectedIndex = 2 ' IT, no translations: deleting it is a change to save
            _Messages.AddRange(Answering(DialogResult.Yes, Sub() form.MenuDeleteLang.PerformClick()))
            ' Removing the folder the window saves into makes the save fail.
            Directory.Delete("Preferences", True)
            ' The failure is reported in one message box. DataChanged stays True, so the unsaved
            ' change is still flagged.
            Assert.Single(Answering(DialogResult.OK, Sub() form.BtnSave.PerformClick()))
            Assert.True(form.Translations.DataChanged)
        End Using
    End Sub

    <Fact>
    Public Sub EmptyCellsOfAWorkbookMadeElsewhereAreSkipped()
        ' Merge.xlsx is written as Excel writes (shared strings; the empty DE cell of MsgHello left out).
        Dim t As LangTranslationsEdit = OpenCopy()
        Dim imported As DataSet = ImportExport.ImportExcelFileToDataset(Path.Combine(DataPath, "Merge.xlsx"), 1, 2)
        ' Row 1 is MsgHello. Its missing DE cell reads as DBNull.
        Assert.True(IsDBNull(imported.Tables("GENERAL").Rows(1)("DE")))

        Assert.True(ImportExport.MergeImportToTranslations(t, imported, True))
        Assert.Equal("Abbruch", t.GetTranslation("GENERAL", "DE", "BtnCancel"))
        Assert.Equal("Hello", t.GetTranslation("GENERAL", "EN", "MsgHello"))
        ' The DBNull cell is skipped, so no empty DE entry is created.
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
        ' The duplicate check ignores case: "general" matches GENERAL.
        Assert.False(t.ValidCategory("general", msg))
        Assert.Equal("Kategorie ist schon vorhanden.", msg)
        ' A valid name clears msg.
        Assert.True(t.ValidCategory("TOOLS", msg))
        Assert.Equal("", msg)
    End Sub

    <Fact>
    Public Sub NewKeyMustBeGivenAndUnusedInTheCategory()
        Dim t As LangTranslationsEdit = OpenCopy()
        Dim msg As String = "unchanged"
        ' An empty key fails without touching msg.
        Assert.False(t.ValidKey("", "GENERAL", msg))
        Assert.Equal("unchanged", msg)
        Assert.False(t.ValidKey("BtnOK", "GENERAL", msg))
        Assert.Equal("Schlüssel BtnOK existiert bereits.", msg)
        ' The same key is free in another category, so keys are unique per category only.
        Assert.True(t.ValidKey("BtnOK", "INTERN", msg))
    End Sub
End Class
