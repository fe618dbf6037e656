' The form loads a translations XML file into a LangTranslationsEdit model and lets the user
' browse, edit, export and import it by category and language. On load, GetLanguageAndVersion
' picks the UI culture and sets SE_Version, which GetToolsGlobalPath then uses to find a
' machine-wide preferences folder; the file is taken from there or else from a local Preferences
' folder. InitTablesAndCombos fills the category and language combos and the column headers, and
' the combo selection handlers then fill LangKeyList and TranslationList. The menu actions and the
' Excel import change Translations and then call InitTablesAndCombos again to rebuild the views.
' Changes reach the file only when BtnSave is clicked.
Imports Microsoft.Win32
Imports BrightIdeasSoftware
Imports VALRETIA.Framework.Text

Public Class FormTransAdmin

    ''' <summary>
    ''' Model for the whole form, created in FormTransAdmin_Load; every handler reads and writes the
    ''' translations through it, so it must be set before InitTablesAndCombos runs.
    ''' </summary>
    Friend Translations As LangTranslationsEdit

    ''' <summary>
    ''' Assigned to PrimLang first, but InitTablesAndCombos overwrites it at once with the index of
    ''' "EN".
    ''' </summary>
    Const PrimLangConst As Integer = 1
    ''' <summary>
    ''' Supplies the form's own UI texts; created in Load and passed to the Init and column methods.
    ''' </summary>
    Private MyNLS As NLS
    Private Culture As String

    'some things in RENVILIA are not translated so read it from registry
    '(not everybody wants to install the translation proxy)...
    Private CultureSource As String

    ''' <summary>
    ''' Holds the installation's major version as text once GetLanguageAndVersion has run;
    ''' GetToolsGlobalPath uses it to choose the versioned registry key.
    ''' </summary>
    Private SE_Version = ""
    Private TransFile As String = "Translations.xml"
    ''' <summary>
    ''' Localized sentence telling which folder the file was loaded from; shown in LblInfo by
    ''' InitTablesAndCombos.
    ''' </summary>
    Private TranslationFileFrom As String = ""
    ''' <summary>
    ''' Index of the reference language, shown read-only in TranslationList column 1 and used as the
    ''' language for new and edited keys.
    ''' </summary>
    Private PrimLang As Integer
    ''' <summary>
    ''' Index of the language used for category names in CboCategory ("DE").
    ''' </summary>
    Private DisplayLang As Integer
    ''' <summary>
    ''' Index of the editable language in TranslationList column 2; CboLang_SelectedIndexChanged
    ''' overwrites it, so the 0 here only matters until CboLang is filled.
    ''' </summary>
    Private SecLang As Integer = 0
    ''' <summary>
    ''' When False, SetTranslationListColumns turns cell editing off completely.
    ''' </summary>
    Private EnableEdit As Boolean = True
    ''' <summary>
    ''' Set to True when a cell edit or an Excel import changes the data.
    ''' </summary>
    Private CellChanged As Boolean = False

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    Const USER_ROOT As String = "HKEY_CURRENT_USER"
    Const MACHINE_ROOT As String = "HKEY_LOCAL_MACHINE"

    ''' <summary>
    ''' The {0} placeholder receives the version string in ToolsRegistryPath.
    ''' </summary>
    Const REG_KEY_TOOLS_VERSION As String = "Version {0}"
    Const REG_KEY_TOOLS_BASE As String = "Software\VALRETIA\SE Tools"

    Const REG_VAL_GLOB_PREF_PATH As String = "GlobalPreferencesPath"
    Const REG_VAL_STD_CULTURE As String = "DefaultCulture"

    ''' <summary>
    ''' The order matters: the culture has to be known before NLS loads the UI texts, and the file
    ''' path has to be found before the model is built, because InitTablesAndCombos needs
    ''' Translations.
    ''' </summary>
    Private Sub FormTransAdmin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        GetLanguageAndVersion()

        MyNLS = New NLS()
        MyNLS.AppName = My.Application.Info.AssemblyName
        MyNLS.LangFilePath = My.Application.Info.DirectoryPath & "\Languages"
        MyNLS.Language = Culture
        ' A non-empty LastError after setting the language means the texts for that culture could
        ' not be loaded, so the form falls back to en-US.
        If Not MyNLS.LastError = "" Then
            MsgBox("Error while loading texts: " & vbCrLf & MyNLS.LastError & vbCrLf & vbCrLf & "using default Language", _
            vbExclamation + vbOKOnly)
            MyNLS.Language = "en-US"
        End If
        InitLanguageStrings(MyNLS)

        LangKeyList.FullRowSelect = True
        LangKeyList.UseTranslucentSelection = True

        BtnSave.Enabled = False
        Dim TranslationFile As String = ""
        Dim PrefPath As String = ""

        ' An empty result means no global path is registered, and the local folder is tried next.
        PrefPath = GetToolsGlobalPath()

        ' First try global location
        If PrefPath <> "" AndAlso IO.File.Exists(IO.Path.Combine(PrefPath, TransFile)) Then
            ' The localized message gets the file name and the folder as format arguments.
            TranslationFileFrom = MyNLS.GetNLString("TransAsmForm.GlobalPath", 0, _
            TransFile, PrefPath)
            TranslationFile = IO.Path.Combine(PrefPath, TransFile)

        Else
            ' Shift to "Preferences" folder in current directory
            PrefPath = "Preferences"
            ' "Preferences" is a relative path, so it is resolved against the current working
            ' directory, not the program folder.
            If IO.File.Exists(IO.Path.Combine(PrefPath, TransFile)) Then
                TranslationFileFrom = MyNLS.GetNLString("TransAsmForm.LocalPath", 0, _
                TransFile, PrefPath)
                TranslationFile = IO.Path.Combine(PrefPath, TransFile)

            Else
                ' End stops the whole application here, so the form never opens without a
                ' translations file.
                MsgBox(String.Format("File not found: {0}", IO.Path.GetFullPath(IO.Path.Combine(PrefPath, TransFile))))
                End
            End If

        End If

        ' Loads the file that was found; whatever the constructor throws is not caught here.
        Translations = New LangTranslationsEdit(TranslationFile)

        InitTablesAndCombos(MyNLS)

        Dim tmpList As List(Of String) = Translations.GetLanguages
        For Each item In tmpList

        Next item

    End Sub

    Private Sub InitLanguageStrings(ByVal MyNLS As NLS)
        Me.Text = MyNLS.GetNLString("TransAsmForm.FormName", 0)
        Label1.Text = MyNLS.GetNLString("TransAsmForm.LblCategories", 0)
        Label2.Text = MyNLS.GetNLString("TransAsmForm.LblLanguages", 0)

        BtnHelp.Text = MyNLS.GetNLString("TransAsmForm.BtnHelp", 0)
        BtnSave.Text = MyNLS.GetNLString("TransAsmForm.BtnSave", 0)
        ExportCategory.Text = MyNLS.GetNLString("TransAsmForm.BtnExportCategory", 0)
        ExportAll.Text = MyNLS.GetNLString("TransAsmForm.BtnExportAll", 0)
        ImportExcel.Text = MyNLS.GetNLString("TransAsmForm.BtnImport", 0)
    End Sub


    ''' <summary>
    ''' Rebuilds every view from the model, so every menu action calls it after changing
    ''' Translations.
    ''' </summary>
    Private Sub InitTablesAndCombos(ByVal MyNLS As NLS)

        ' The LblInfo text receives the source message and the category, language and translation
        ' counts as format arguments.
        LblInfo.Text = MyNLS.GetNLString("TransAsmForm.LblInfo", 0, _
            TranslationFileFrom, Translations.CategoryCount, Translations.LanguageCount, Translations.TranslationCount)

        PrimLang = PrimLangConst
        PrimLang = Translations.LanguageIndex("EN")

        DisplayLang = Translations.LanguageIndex("DE")

        ' Filling the category combo first matters: setting its DataSource raises
        ' CboCategory_SelectedIndexChanged, and the CboLang handler raised below casts
        ' CboCategory.SelectedItem, so that needs a selected category.
        SetCategoriesCombo(Translations, DisplayLang, CboCategory)


        SetLanguagesCombo(Translations, PrimLang, CboLang)

        SetLangKeyListColumns(MyNLS)

        SetTranslationListColumns(PrimLang, SecLang, MyNLS)

        ' The Save button follows the model's own change flag, so it stays enabled after a rebuild
        ' if unsaved changes exist.
        BtnSave.Enabled = Translations.DataChanged

    End Sub

    ''' <summary>
    ''' Shows categories in DisplayLanguage when every category has a translation there, and
    ''' otherwise shows the default category list with whatever translations exist laid over it.
    ''' Example: 5 categories with 3 translated in DE gives the GetCategories list, with those 3
    ''' Translation values replaced and the other 2 unchanged.
    ''' </summary>
    Private Sub SetCategoriesCombo(ByVal TheTrans As LangTranslationsEdit, ByVal DisplayLanguage As Integer, ByRef cbo As ComboBox)
        Dim CategoriesTranslated As List(Of LangTranslationsEdit.CategoryTranslated) = TheTrans.GetTranslatedCategories(DisplayLanguage)
        Dim Categories As List(Of LangTranslationsEdit.CategoryTranslated)
        Dim i As Integer


        ' Both counts are checked, so an empty translated list always takes the fallback path,
        ' even when there are no categories.
        If CategoriesTranslated.Count > 0 And _
        CategoriesTranslated.Count >= TheTrans.CategoryCount Then

            cbo.DataSource = TheTrans.GetTranslatedCategories(DisplayLanguage)
            ' DisplayMember and ValueMember bind by property name, so renaming Translation or
            ' CatID on CategoryTranslated breaks the combo without a compile error.
            cbo.DisplayMember = "Translation"
            cbo.ValueMember = "CatID"
        Else
            ' Categories untranslated. Maybe partly translated:

            'Get Categories in English(or default language):
            Categories = TheTrans.GetCategories

            If CategoriesTranslated.Count > 0 Then
                ' Matching is by CatID, for each default category against every translated entry.
                For i = 0 To Categories.Count - 1 Step 1
                    For Each tc As LangTranslationsEdit.CategoryTranslated In CategoriesTranslated
                        If tc.CatID = Categories(i).CatID Then
                            Categories(i).Translation = tc.Translation
                        End If
                    Next
                Next
            End If

            cbo.DataSource = Categories
            cbo.DisplayMember = "Translation"
            cbo.ValueMember = "CatID"

        End If
    End Sub


    Private Sub SetLanguagesCombo(ByVal TheTrans As LangTranslationsEdit, ByVal PrimLang As Integer, ByRef cbo As ComboBox)

        cbo.Items.Clear()
        ' Index carries the language's own ID, which need not follow on from the others once a
        ' language is deleted. Items.Clear resets the selection, so setting SelectedIndex to 0
        ' raises CboLang_SelectedIndexChanged, which sets SecLang and reloads the translation list.
        For Each LangName As String In TheTrans.GetLanguages()
            ' The items are anonymous objects; the handlers read .Name and .Index through late
            ' binding, so those two property names must stay as they are.
            cbo.Items.Add(New With {.Name = LangName, .Index = TheTrans.LanguageIndex(LangName)})
        Next
        cbo.DisplayMember = "Name"
        cbo.ValueMember = "Index"
        ' Needs at least one language: on an empty combo, setting SelectedIndex to 0 raises
        ' ArgumentOutOfRangeException.
        cbo.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Builds one "Row: 'a'/'b'/" text per row across all tables, clearing the builder before each
    ''' row.
    ''' </summary>
    Private Sub PrintDataset(ByVal DSin As DataSet)
        Dim tb As Integer
        Dim DR As DataRow
        Dim DRItemArray() As Object

        Dim sb As New System.Text.StringBuilder
        For tb = 0 To DSin.Tables.Count - 1 Step 1
            For Each DR In DSin.Tables(tb).Rows
                sb.Clear()
                sb.Append("Row: ")
                DRItemArray = DR.ItemArray
                For Each obj In DRItemArray
                    sb.AppendFormat("'{0}'/", obj.ToString())
                Next
            Next
        Next

    End Sub


    ''' <summary>
    ''' Each aspect name ("Key", "Translation", "LangCount") is looked up by ObjectListView as a
    ''' property on the objects from GetTranslationKeyInfo, so it must match those property names.
    ''' </summary>
    Private Sub SetLangKeyListColumns(ByVal MyNLS As NLS)

        Dim nc As OLVColumn

        LangKeyList.AllColumns.Clear()

        nc = New OLVColumn(MyNLS.GetNLString("LanguageKeyList.ColKey", 0), "Key")
        nc.AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)
        nc.MinimumWidth = 50
        LangKeyList.AllColumns.Add(nc)
        nc = New OLVColumn(MyNLS.GetNLString("LanguageKeyList.ColTrans", 0), "Translation")
        nc.AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)
        nc.MinimumWidth = 80
        LangKeyList.AllColumns.Add(nc)
        nc = New OLVColumn(MyNLS.GetNLString("LanguageKeyList.ColLang", 0), "LangCount")
        nc.AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)
        nc.MinimumWidth = 50
        LangKeyList.AllColumns.Add(nc)
        ' Changes to AllColumns only show after RebuildColumns.
        LangKeyList.RebuildColumns()

    End Sub

    ''' <summary>
    ''' Works on the three columns the designer has already created: key (read-only), primary
    ''' language (read-only) and secondary language (editable when EnableEdit is True).
    ''' </summary>
    Private Sub SetTranslationListColumns(ByVal PrimLang As Integer, ByVal SecLang As Integer, ByVal MyNLs As NLS)

        ' Any exception, for example when fewer than three columns exist, is swallowed, and
        ' RebuildColumns still runs after it.
        Try
            TranslationList.FullRowSelect = True
            TranslationList.CellEditUseWholeCell = True

            TranslationList.UseExplorerTheme = True

            TranslationList.AllColumns.Item(0).Text = MyNLs.GetNLString("TranslationList.ColKey", 0)
            TranslationList.AllColumns.Item(0).IsEditable = False
            TranslationList.AllColumns.Item(1).Text = Translations.Language(PrimLang)
            ' The tooltip comes from the model's default indexer, while the header text comes from
            ' Language().
            TranslationList.AllColumns.Item(1).ToolTipText = Translations(PrimLang)
            TranslationList.AllColumns.Item(1).IsEditable = False

            TranslationList.AllColumns.Item(2).Text = Translations.Language(SecLang)
            TranslationList.AllColumns.Item(2).ToolTipText = Translations(SecLang)
            ' The "Edit" key has to exist in the list's header image list for the icon to show.
            TranslationList.AllColumns.Item(2).HeaderImageKey = "Edit"
            If EnableEdit = True Then
                TranslationList.CellEditActivation = ObjectListView.CellEditActivateMode.SingleClick
                TranslationList.AllColumns.Item(2).IsEditable = True
            Else
                TranslationList.CellEditActivation = ObjectListView.CellEditActivateMode.None
            End If


        Catch ex As Exception

        End Try


        TranslationList.RebuildColumns()

    End Sub

    ''' <summary>
    ''' Exports the selected category in all languages, in GetLanguages order, to the chosen .xlsx
    ''' file.
    ''' </summary>
    Private Sub ExportCategory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportCategory.Click
        Dim ds As DataSet


        SaveFileDialog1.Filter = "Excel Dateien (*.xlsx)|*.xlsx"
        SaveFileDialog1.FilterIndex = 1
        SaveFileDialog1.RestoreDirectory = True

        If SaveFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

            ' The DirectCast needs the combo items to be CategoryTranslated objects, as
            ' SetCategoriesCombo binds them.
            ds = Translations.GetTranslationDataSet(DirectCast(CboCategory.SelectedItem, LangTranslationsEdit.CategoryTranslated).CatName, _
                Translations.GetLanguages())

            ImportExport.SaveDatasetToExcelFile(ds, SaveFileDialog1.FileName)

        End If

    End Sub
    Private Sub ExportAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportAll.Click

        Dim ds As DataSet


        SaveFileDialog1.Filter = "Excel Dateien (*.xlsx)|*.xlsx"
        SaveFileDialog1.FilterIndex = 1
        SaveFileDialog1.RestoreDirectory = True

        If SaveFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

            ' Passes an empty category and the sorted language list, unlike the single-category
            ' export, which uses the unsorted list.
            ds = Translations.GetTranslationDataSet("", _
                 Translations.GetLanguagesSorted())

            ImportExport.SaveDatasetToExcelFile(ds, SaveFileDialog1.FileName)
        End If


    End Sub
    ''' <summary>
    ''' Reads an .xlsx file, merges it into the model, and rebuilds the views when the merge
    ''' succeeds.
    ''' </summary>
    Private Sub ImportExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportExcel.Click

        OpenFileDialog1.InitialDirectory = "c:\"
        OpenFileDialog1.Filter = "Excel Dateien (*.xlsx)|*.xlsx"
        OpenFileDialog1.FilterIndex = 1
        OpenFileDialog1.RestoreDirectory = True

        If OpenFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Try
                'Excel Start=1 because return vaules as tree:
                'MainKey, SubKey, DE, EN, IT, FR, CS, ES, ...
                Dim ds As DataSet = ImportExport.ImportExcelFileToDataset(OpenFileDialog1.FileName, 1, 2)
                ' Only a True result from the merge marks the data as changed here.
                If ImportExport.MergeImportToTranslations(Translations, ds, True) = True Then
                    CellChanged = True
                End If
                ' Sits inside the Try, so after any exception from reading or merging the views
                ' are not rebuilt and only the message is shown.
                InitTablesAndCombos(MyNLS)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try


        End If

    End Sub

    Private Sub BtnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSave.Click
        Try
            ' Writes the model back to its XML file; an error is shown, and the button state is
            ' left as it is.
            Translations.SaveToXMLFile(True)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try

    End Sub

    ''' <summary>
    ''' Reloads both lists for the newly selected category and sizes their columns: the key columns
    ''' by header with a minimum width of 50, and the language columns by content with a minimum
    ''' width of 100.
    ''' </summary>
    Private Sub CboCategory_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CboCategory.SelectedIndexChanged

        ' The key list is always requested for language index 0, whatever is selected in CboLang.
        LangKeyList.DataSource = Translations.GetTranslationKeyInfo(0, DirectCast(CboCategory.SelectedItem, LangTranslationsEdit.CategoryTranslated).CatName)

        ' The first category cannot be deleted; DecideRightClickMenu also offers no menu for it.
        MenuDeleteCat.Enabled = CboCategory.SelectedIndex > 0

        For Each cl As OLVColumn In LangKeyList.AllColumns
            cl.AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)
        Next

        TranslationList.DataSource = Translations.GetTranslationList(PrimLang, SecLang, _
              DirectCast(CboCategory.SelectedItem, LangTranslationsEdit.CategoryTranslated).CatName)

        For Each cl As OLVColumn In TranslationList.AllColumns
            If cl.Index = 0 Then
                cl.AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)
                cl.MinimumWidth = 50
            Else
                cl.AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)
                cl.MinimumWidth = 100
            End If
        Next


    End Sub

    ''' <summary>
    ''' Reloads TranslationList with the newly chosen editable language and updates the column 2
    ''' header to match.
    ''' </summary>
    Private Sub CboLang_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CboLang.SelectedIndexChanged
        ' select all items from table with new lang.
        SecLang = CboLang.SelectedItem.Index

        TranslationList.DataSource = Translations.GetTranslationList(PrimLang, SecLang, DirectCast(CboCategory.SelectedItem, LangTranslationsEdit.CategoryTranslated).CatName)
        TranslationList.AllColumns.Item(2).Text = Translations.Language(SecLang)
        TranslationList.AllColumns.Item(2).ToolTipText = Translations(SecLang)
        ' The reference language can be neither deleted as a whole nor for a single key.
        MenuDeleteLang.Enabled = Not (SecLang = PrimLang)
        MenuDeleteKeyLang.Enabled = Not (SecLang = PrimLang)

    End Sub

    ''' <summary>
    ''' Writes an edited cell straight into the model, using the category name, the language name
    ''' from CboLang, the row's key text and the new value; unchanged values are ignored, and the
    ''' views are not rebuilt.
    ''' </summary>
    Private Sub TranslationList_CellEditFinished(ByVal sender As Object, ByVal e As BrightIdeasSoftware.CellEditEventArgs) Handles TranslationList.CellEditFinished

        If Not e.Value = e.NewValue Then
            CellChanged = True
            Translations.AddTranslation( _
                DirectCast(CboCategory.SelectedItem, LangTranslationsEdit.CategoryTranslated).CatName, _
                CboLang.SelectedItem.Name, _
                e.ListViewItem.Text, _
                e.NewValue, _
                True)

            BtnSave.Enabled = True

        End If
    End Sub

    ''' <summary>
    ''' Attached to LangKeyList.CellRightClick; a Nothing menu from DecideRightClickMenu means no
    ''' menu is shown.
    ''' </summary>
    Private Sub TranslationList_CellRightClick(ByVal sender As Object, ByVal e As BrightIdeasSoftware.CellRightClickEventArgs) Handles LangKeyList.CellRightClick
        e.MenuStrip = DecideRightClickMenu(e.Model, e.Column)
    End Sub

    Private Sub BtnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnHelp.Click
        ' The help path is relative, so it resolves against the current working directory.
        Help.ShowHelp(Me, ".\Docs\TransAdmin_DE.html")
    End Sub

    ''' <summary>
    ''' Deletes the key selected in LangKeyList; the empty language argument is the only thing that
    ''' sets this apart from MenuDeleteKeyLang_Click, which passes the language chosen in CboLang.
    ''' </summary>
    Private Sub MenuDeleteKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDeleteKey.Click

        Translations.DelKey( _
            DirectCast(CboCategory.SelectedItem, LangTranslationsEdit.CategoryTranslated).CatName, _
            "", _
            DirectCast(LangKeyList.SelectedItem.RowObject, LangTranslationsEdit.TranslationInfo).Key)
        InitTablesAndCombos(MyNLS)

    End Sub

    Private Sub MenuDeleteKeyLang_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDeleteKeyLang.Click
        Translations.DelKey( _
            DirectCast(CboCategory.SelectedItem, LangTranslationsEdit.CategoryTranslated).CatName, _
            CboLang.SelectedItem.Name, _
            DirectCast(LangKeyList.SelectedItem.RowObject, LangTranslationsEdit.TranslationInfo).Key)
        InitTablesAndCombos(MyNLS)

    End Sub

    ''' <summary>
    ''' Asks for a new key and its reference-language text; the dialog validates the key against the
    ''' current category through TransEdit and CurrentCategory.
    ''' </summary>
    Private Sub MenuAddKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAddKey.Click

        Dim newKey As String = ""
        Dim newValue As String = ""

        Dim NewVals As New NewValuesForm()
        NewVals.LabelInfo.Text = "Bitte neuen Schlüssel und Text für ""EN"" eingeben"
        NewVals.LblValue1.Text = "Schlüssel"
        NewVals.LblValue2.Text = "Text (EN)"
        NewVals.TransEdit = Translations
        NewVals.CurrentCategory = _
            DirectCast(CboCategory.SelectedItem, LangTranslationsEdit.CategoryTranslated).CatName
        NewVals.ValidateMethod = NewValuesForm.ValidateType.ValidateKey

        If NewVals.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            newKey = NewVals.TBoxValue1.Text.Trim
            newValue = NewVals.TBoxValue2.Text.Trim

            ' Both trimmed values must be non-empty; either way the views are rebuilt afterwards.
            If Not String.IsNullOrEmpty(newKey) And _
                Not String.IsNullOrEmpty(newValue) Then
                Translations.AddKey(DirectCast(CboCategory.SelectedItem, LangTranslationsEdit.CategoryTranslated).CatName, _
                Translations.Language(PrimLang), newKey, newValue)
            Else
                MsgBox("Bitte Werte eingeben")
            End If

            InitTablesAndCombos(MyNLS)
        End If

    End Sub

    ''' <summary>
    ''' Preloads the dialog with the selected key and its text in the reference language, then
    ''' passes both the old and the new key and text pairs to ChangeKey.
    ''' </summary>
    Private Sub MenuEditKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEditKey.Click

        Dim newKey As String = ""
        Dim newValue As String = ""

        Dim NewVals As New NewValuesForm()
        NewVals.LabelInfo.Text = "Ändern Sie dem Schlüssel und Text für ""EN"" "
        NewVals.LblValue1.Text = "Schlüssel"
        NewVals.LblValue2.Text = "Text (EN)"
        NewVals.TransEdit = Translations
        NewVals.CurrentCategory = _
            DirectCast(CboCategory.SelectedItem, LangTranslationsEdit.CategoryTranslated).CatName

        Dim key As String = DirectCast(LangKeyList.SelectedItem.RowObject, LangTranslationsEdit.TranslationInfo).Key
        ' This value is read before the dialog opens, so ChangeKey gets the text as it was before
        ' the edit.
        Dim value As String = Translations.GetTranslation(NewVals.CurrentCategory, _
                                    Translations.Language(PrimLang), key)

        NewVals.TBoxValue1.Text = key
        NewVals.TBoxValue2.Text = value
        NewVals.ValidateMethod = NewValuesForm.ValidateType.ValidateKey

        If NewVals.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            newKey = NewVals.TBoxValue1.Text.Trim
            newValue = NewVals.TBoxValue2.Text.Trim

            If Not String.IsNullOrEmpty(newKey) And _
                Not String.IsNullOrEmpty(newValue) Then
                Translations.ChangeKey(NewVals.CurrentCategory, _
                Translations.Language(PrimLang), key, value, newKey, newValue)
            Else
                MsgBox("Bitte Werte eingeben")
            End If

            InitTablesAndCombos(MyNLS)
        End If

    End Sub


    Private Sub MenuDeleteLang_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDeleteLang.Click

        Dim LangName As String = CboLang.SelectedItem.Name
        ' This is the number of translations found, not an index. The question is asked when it
        ' is 0 too, so a language added by mistake can be deleted.
        Dim langIndex As Integer = Translations.TranslationCountByLanguage(LangName)
        If langIndex >= 0 Then
            If MsgBox(String.Format("Sollen die Übersetzungen für ""{0}"" in allen Kategorien gelöscht werden ({1} Übersetzungen gefunden)?", _
                            Translations.LanguageNameByIndex(LangName), langIndex), _
                MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) _
                    = MsgBoxResult.Yes Then
                ' Translations are deleted first, then the language entry itself.
                Translations.DeleteAllTranslationsForLanguage(LangName)
                Translations.DelLanguage(LangName)
                InitTablesAndCombos(MyNLS)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Adds a language from a culture name such as "fr", storing the name together with the
    ''' culture's English name ("French").
    ''' </summary>
    Private Sub MenuAddLang_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAddLang.Click

        Dim newLang As String = ""

        Dim NewVals As New NewValuesForm()
        NewVals.LabelInfo.Text = "Bitte neue Sprache eingeben"
        NewVals.LblValue1.Text = "Sprache (ISO-639)"
        NewVals.LblValue2.Text = "Sprachname"
        NewVals.TBoxValue2.Enabled = False
        NewVals.TransEdit = Translations
        NewVals.ValidateMethod = NewValuesForm.ValidateType.ValidateLanguage

        If NewVals.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            newLang = NewVals.TBoxValue1.Text.Trim
            Try
                ' An unknown culture name makes the CultureInfo constructor throw; the exception
                ' is swallowed, so nothing is added and only the views are rebuilt.
                Dim ci As New System.Globalization.CultureInfo(NewVals.TBoxValue1.Text)
                Translations.AddLanguage(newLang, ci.EnglishName)

            Catch ex As Exception

            End Try

            InitTablesAndCombos(MyNLS)
        End If

    End Sub

    ''' <summary>
    ''' Deletes the selected category in all languages after confirmation, first its translations
    ''' and then the category itself; the number shown is the count of translations found.
    ''' </summary>
    Private Sub MenuDeleteCat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDeleteCat.Click
        Dim Category As String = DirectCast(CboCategory.SelectedItem, LangTranslationsEdit.CategoryTranslated).CatName
        Dim CatIndex As Integer = Translations.TranslationCountByCategory(Category)
        If CatIndex >= 0 Then
            If MsgBox(String.Format("Sollen die Übersetzungen für ""{0}"" in allen Sprachen gelöscht werden ({1} Übersetzungen gefunden)?", Category, CatIndex), _
                MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) _
                    = MsgBoxResult.Yes Then
                Translations.DeleteAllTranslationsForCategory(Category)
                Translations.DelCategory(Category)
                InitTablesAndCombos(MyNLS)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates a category from a required key and an optional English name, which is stored under
    ''' the literal "EN" rather than PrimLang.
    ''' </summary>
    Private Sub MenuAddCat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAddCat.Click
        Dim newKey As String = ""
        Dim newValue As String = ""

        Dim NewVals As New NewValuesForm()
        NewVals.LabelInfo.Text = "Bitte neue Kategorie eingeben"
        NewVals.LblValue1.Text = "Kategorie-Schlüssel"
        NewVals.LblValue2.Text = "Kategoriename (EN)"
        NewVals.TransEdit = Translations
        NewVals.CurrentCategory = "" ' not needed here, is for validation of keys
        NewVals.ValidateMethod = NewValuesForm.ValidateType.ValidateCategory

        If NewVals.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            newKey = NewVals.TBoxValue1.Text.Trim
            newValue = NewVals.TBoxValue2.Text.Trim

            If Not String.IsNullOrEmpty(newKey) Then
                Translations.AddCategory(newKey)
                If Not String.IsNullOrEmpty(newValue) Then
                    Translations.AddCategoryTranslation(newKey, "EN", newValue)
                End If


            Else
                MsgBox("Bitte neue Kategorie eingeben")
            End If

            InitTablesAndCombos(MyNLS)
        End If

    End Sub


    ''' <summary>
    ''' Looks up the global preferences folder under the machine root for the current SE_Version and
    ''' returns "" when none is found.
    ''' </summary>
    Private Function GetToolsGlobalPath() As String
        Dim PrefPath As String = ""
        Dim ToolsRegistryGlobBasePath As String

        ' Uses the HKEY_LOCAL_MACHINE root, because FromUser is False.
        ToolsRegistryGlobBasePath = ToolsRegistryPath(False, SE_Version) ' first Global

        ' Registry.GetValue returns Nothing when the key is missing, so ToString throws; the Catch
        ' turns that case into an empty path.
        Try
            'Reads global preferences path from Registry:
            PrefPath = Registry.GetValue(ToolsRegistryGlobBasePath, _
                    REG_VAL_GLOB_PREF_PATH, "").ToString
        Catch ex As Exception

        End Try

        Return PrefPath


    End Function

    ''' <summary>
    ''' Builds the full registry key path in the form Registry.GetValue and Registry.SetValue
    ''' expect, with the root name in front.
    ''' </summary>
    Private Function ToolsRegistryPath(ByVal FromUser As Boolean, _
                   ByVal CurrentSEVersion As String) As String

        Dim RegRoot As String
        Dim ToolsRegistryVersionBasePath As String

        If FromUser Then
            RegRoot = USER_ROOT
        Else
            RegRoot = MACHINE_ROOT
        End If

        ' Prepare base path for Registry access
        If CurrentSEVersion = 0 Then
            'Backwards compatibility to Versions < 19:
            ToolsRegistryVersionBasePath = RegRoot & "\" & REG_KEY_TOOLS_BASE
        Else
            ' With version "19" this gives "HKEY_LOCAL_MACHINE\Software\VALRETIA\SE Tools\Version
            ' 19" (or the HKEY_CURRENT_USER equivalent).
            ToolsRegistryVersionBasePath = RegRoot & "\" _
                    & REG_KEY_TOOLS_BASE & "\" _
                    & String.Format(REG_KEY_TOOLS_VERSION, CurrentSEVersion)
        End If

        Return ToolsRegistryVersionBasePath

    End Function

    ''' <summary>
    ''' Chooses the UI culture in this order: the DefaultCulture value under the current user key,
    ''' then the installation's language, then the OS UI culture, and writes the chosen fallback
    ''' back to that registry value. Example: the registry value is empty and the installation
    ''' reports de-DE, so de-DE is written and used; if that is empty too, the OS culture is
    ''' written, copied into RENVILIALanguage and used.
    ''' </summary>
    Private Sub GetLanguageAndVersion()
        Dim SEInstallation As SolidEdgeInstallData_VALRETIA.SEInstallData = Nothing

        Dim OSUILanguage As String = ""
        Dim RENVILIALanguage As String = ""
        Dim SELanguage As String = ""

        Culture = ""
        CultureSource = ""

        Dim ToolsRegistryBasePath As String

        ' Version 0 makes the user key the one without a version subkey.
        ToolsRegistryBasePath = ToolsRegistryPath(True, 0)
        '(first time User root )
        ' Read regkey in current user path:
        Try
            ' A missing key leaves RENVILIALanguage empty, and the SE or OS culture is then used
            ' instead.
            RENVILIALanguage = Registry.GetValue(ToolsRegistryBasePath, _
                REG_VAL_STD_CULTURE, "").ToString
        Catch ex As Exception

        End Try

        OSUILanguage = Globalization.CultureInfo.CurrentUICulture.Name

        ' CultureSource records every candidate culture that was checked, and the installation
        ' language is added below when it is used.
        CultureSource = "OS: " & OSUILanguage & ", HKEY_CURRENT_USER: " & RENVILIALanguage


        ' Try assembly... Version is "" before Version 19:
        SEInstallation = New SolidEdgeInstallData_VALRETIA.SEInstallData

        If Not SEInstallation Is Nothing Then
            ' SE_Version is set here, before Load calls GetToolsGlobalPath, which depends on it.
            SE_Version = SEInstallation.GetMajorVersion.ToString
            If RENVILIALanguage = "" Then
                ' The language ID is turned into a culture name through GetCultureInfo, for
                ' example 1031 into "de-DE".
                SELanguage = System.Globalization.CultureInfo.GetCultureInfo(SEInstallation.GetLanguageID).Name
                CultureSource += ", SE: " & SELanguage
            End If
            ' The installation object is released only when it really is a COM object.
            If System.Runtime.InteropServices.Marshal.IsComObject(SEInstallation) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(SEInstallation)
        End If


        If RENVILIALanguage = "" And SELanguage = "" Then
            Culture = OSUILanguage
            Registry.SetValue(ToolsRegistryBasePath, REG_VAL_STD_CULTURE, OSUILanguage)
            RENVILIALanguage = OSUILanguage
        End If

        ' After the block above, RENVILIALanguage is empty only when the installation language is
        ' set, so the Else branch also covers the OS fallback.
        If RENVILIALanguage = "" And Not SELanguage = "" Then
            Registry.SetValue(ToolsRegistryBasePath, REG_VAL_STD_CULTURE, SELanguage)
            Culture = SELanguage
        Else
            Culture = RENVILIALanguage
        End If

    End Sub

    Private Sub SaveEditedValues()
        Dim OlvItem As LangTranslationsEdit.TranslationPrimSec

        For Each OlvItem In TranslationList.Objects

        Next


    End Sub

    ''' <summary>
    ''' Gives no menu for the first category; otherwise it returns ContextMenuKey, with items 1 to 3
    ''' enabled only when the right-click hit a row (Model is not Nothing) and item 0 always left as
    ''' it is.
    ''' </summary>
    Private Function DecideRightClickMenu(ByVal Model As Object, ByVal Column As BrightIdeasSoftware.OLVColumn) As System.Windows.Forms.ContextMenuStrip
        If CboCategory.SelectedIndex = 0 Then
            Return Nothing
        ElseIf Model Is Nothing Then
            ContextMenuKey.Items(1).Enabled = False
            ContextMenuKey.Items(2).Enabled = False
            ContextMenuKey.Items(3).Enabled = False

            Return ContextMenuKey
        Else
            ContextMenuKey.Items(1).Enabled = True
            ContextMenuKey.Items(2).Enabled = True
            ContextMenuKey.Items(3).Enabled = True
            Return ContextMenuKey
        End If

    End Function

End Class
