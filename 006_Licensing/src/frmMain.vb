' Shows which add-in tools are licensed and enabled on this computer, and lets an administrator
' import a license file, switch tools on or off, change the shared preferences folder and pick the
' UI language. On load, the text lookup, tool set and program options are set up and the global
' preferences path is checked; InitForm then sets captions and admin-dependent enabling, and
' FillForm reads the computer licenses and fills lvwProducts through DisplayLicenseModel. Opening
' a license file swaps m_FileLics in as the displayed set. Saving writes those licenses and then
' the checkbox states, and a reread restores the computer licenses. m_WaitForUserChanges is
' cleared around each refill so the list's check handlers react only to user clicks.
Imports VALRETIA.SEConstants
Imports VALRETIA.Framework.Text
Imports VALRETIA.SE
Imports System.Windows.Forms

''' <summary>
''' Holds the tool set, both license sets and the two child dialogs for the lifetime of the window;
''' the dialogs are created on first use and reused afterwards.
''' </summary>
Public Class frmMain
    ''' <summary>
    ''' Text lookup for every caption and message; its Language follows MyTools.Culture and is
    ''' refreshed on each language change before InitForm runs.
    ''' </summary>
    Private MyNLS As NLS
    ''' <summary>
    ''' Passed to the MyNLS text lookups; InitForm checks it once, after the title lookup, and a
    ''' value above zero there selects PROG_TITLE.
    ''' </summary>
    Private NLSErr As Integer
    Private ProgOptions As MyProgramOptions
    ''' <summary>
    ''' Recomputed on every InitForm; it decides whether checkboxes may change, whether the
    ''' preference and license groups are enabled, and the EditMode of the preferences dialog.
    ''' </summary>
    Private IsRunAsAdmin As Boolean
    ''' <summary>
    ''' Stays empty for an administrator; otherwise InitForm fills it and it is appended to every
    ''' gboxLicenses caption.
    ''' </summary>
    Private AdminHint As String = ""
    Private MyTools As SEAddinTools
    Private NewVersion As String
    ''' <summary>
    ''' Created only in FillForm, and only when an SE main version above zero is known;
    ''' RereadFromRegistry re-reads into this same object.
    ''' </summary>
    Private m_ComputerLics As VALRETIATools_Licenses  ' im Speicher befindliche Lizenzen
    ''' <summary>
    ''' Created on the first OpenLicenseFile call and reused for every later file, so each
    ''' evaluation overwrites the previous file's data.
    ''' </summary>
    Private m_FileLics As VALRETIATools_Licenses  ' im Speicher befindliche Lizenzen
    ''' <summary>
    ''' StoreNewLicenses reads this to decide whether the file licenses must be written before the
    ''' tool checkboxes.
    ''' </summary>
    Private m_IsFileLicenses As Boolean  ' True wenn vom File gelesen Lizenzen angezeigt werden
    Private m_IsRegLicenses As Boolean  ' True wenn aus Reg gelesene Lizenzen angezeigt werden
    ''' <summary>
    ''' False while the code itself fills or changes lvwProducts; the ItemCheck and ItemChecked
    ''' handlers only enforce rules while it is True.
    ''' </summary>
    Private m_WaitForUserChanges As Boolean
    Private MyPreferencesForm As Preferences
    Private MyTooInfoForm As ToolInfo
    Private LangToolStripItems As List(Of ToolStripMenuItem)
    Private Const PROG_TITLE As String = "VALRETIA SE Tools License manager"
    ''' <summary>
    ''' Tag of the language menu entry that follows the SE culture; ToolStripLang_Click turns it
    ''' into an empty language preference.
    ''' </summary>
    Private Const USE_SE_CULTURE_TAG As String = "SolidEdge"

    ''' <summary>
    ''' Order matters: the text lookup must exist before any localized message, and the tool path
    ''' must be set before the global preferences path can be judged.
    ''' </summary>
    Private Sub FrmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ProgOptions = New MyProgramOptions("")
        MyTools = New SEAddinTools()
        MyNLS = New NLS()
        '------------------------- NLS setup -------------------------------------
        MyNLS.AppName = My.Application.Info.AssemblyName
        MyNLS.LangFilePath = My.Application.Info.DirectoryPath & "\Languages"
        ' The language comes from the tool set, so the SE culture or a saved user choice decides
        ' which language file is loaded.
        MyNLS.Language = MyTools.Culture
        ' This message is fixed English text because the language texts may be exactly what failed
        ' to load.
        If Not MyNLS.LastError = "" Then
            MsgBox("Error while loading texts: " & vbNewLine & MyNLS.LastError & vbNewLine & vbNewLine & "using default Language", MsgBoxStyle.Exclamation)
        End If

        MyTools.ToolPath = My.Application.Info.DirectoryPath & "\Tools"

        If MyTools.ToolPath <> "" Then
            ' Four outcomes: an existing path is shown, with a warning if it is offline; a
            ' fallback to the default path warns, and warns again if the default folder is
            ' missing; a network path hides the preferences button; a missing non-default local
            ' path asks whether to reset to the default.
            If MyTools.GlobalPathExists Then
                Me.txtGlobalPref.Text = MyTools.SavedGlobalPreferencesPath
                If MyTools.GlobalPathIsOffline Then
                    ' OfflineHours fills the message placeholder, so the user sees how long the
                    ' path has been unreachable.
                    MsgBox(MyNLS.GetNLString("Errors.GlobalPathOffline", NLSErr, {MyTools.OfflineHours.ToString}), MsgBoxStyle.Exclamation)
                End If
            Else
                Me.txtGlobalPref.Text = MyTools.SavedGlobalPreferencesPath
                If MyTools.GlobalPathFallbackToDefault Then
                    MsgBox(MyNLS.GetNLString("Errors.GlobalPathUseDefault", NLSErr), MsgBoxStyle.Exclamation)
                    If Not System.IO.Directory.Exists(MyTools.GlobalPreferencesPath) Then
                        MsgBox(MyNLS.GetNLString("Errors.GlobalDefaultPathError", NLSErr), MsgBoxStyle.Exclamation)
                    End If
                Else
                    If MyTools.GlobalPathIsOnNetwork Then
                        BtnPreferences.Visible = False
                    Else
                        ' When the configured path already is the default, there is nothing to
                        ' reset to, so only a missing folder is reported.
                        If MyTools.GlobalPreferencesPath = MyTools.DefaultGlobalPreferencesPath Then
                            If Not System.IO.Directory.Exists(MyTools.GlobalPreferencesPath) Then
                                MsgBox(MyNLS.GetNLString("Errors.GlobalDefaultPathError", NLSErr), MsgBoxStyle.Exclamation)
                            End If
                        Else
                            ' Yes replaces the missing folder with the default path and shows the
                            ' newly saved value; No keeps the missing path as configured.
                            If MsgBox(MyNLS.GetNLString("Errors.GLobalPathNotFound", NLSErr), MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                MyTools.SetGlobalPath(MyTools.DefaultGlobalPreferencesPath)
                                Me.txtGlobalPref.Text = MyTools.SavedGlobalPreferencesPath
                            End If
                        End If
                    End If
                End If
            End If
        End If

        '------------------------- end of NLS setup -------------------------------------
        With ProgOptions.PrivateConfig
            ' The saved bounds go through the same screen check as SaveFormPosition before they
            ' are applied, so the form opens where that check leaves the values.
            WindowsForms.CorrectWindowPositions(Me, .MainFormTop, .MainFormLeft, .MainFormWidth, .MainFormHeight)
            Me.Top = .MainFormTop
            Me.Left = .MainFormLeft
            Me.Width = .MainFormWidth
            Me.Height = .MainFormHeight
            ' Gives the open-file dialog a start folder on the first run; OpenFile_Click later
            ' replaces it with the folder of the last opened file.
            If .LastUsedLicPath = "" Then
                .LastUsedLicPath = My.Computer.FileSystem.SpecialDirectories.MyDocuments
            End If
        End With

        ' Both flags start False so that neither a file nor the computer license set counts as
        ' displayed until FillForm or OpenLicenseFile says so.
        m_IsFileLicenses = False
        m_IsRegLicenses = False
        ' Disabled during the first fill so that the Checked values set while building rows
        ' neither revert nor enable Save and Reread.
        m_WaitForUserChanges = False
        InitForm(MyTools)
        FillForm(MyTools)
        m_WaitForUserChanges = True
    End Sub


    ''' <summary>
    ''' Closing through the window frame saves the bounds; the abort button saves them itself
    ''' because its End statement stops the program without raising this event.
    ''' </summary>
    Private Sub Mainform_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' save the form location
        SaveFormPosition()
    End Sub

    Private Sub HelpToolStripMenuHelp_Click(sender As Object, e As EventArgs) Handles HelpToolStripMenuHelp.Click
        Dim HelpLink As String
        ' Passed empty to the release help lookup; an empty result from that lookup means no help
        ' page was found.
        Dim TargetPage As String = ""

        ' Test release help
        HelpLink = MyTools.GetReleaseHelpURL(TargetPage)

        If HelpLink = "" Then
            ' Shows the configured release help location so the user sees where the lookup
            ' searched.
            MsgBox("Help not found in: " & MyTools.HelpURLRelease)
        Else
            Help.ShowHelp(Me, HelpLink)
        End If

    End Sub

    ''' <summary>
    ''' Cancelling the dialog returns before anything changes; otherwise the file is evaluated at
    ''' once and its folder becomes the next start folder.
    ''' </summary>
    Private Sub OpenFile_Click(sender As Object, e As EventArgs) Handles btnOpenFile.Click
        Dim GetFilename As Windows.Forms.DialogResult

        With OpenFileDialog
            .FileName = ""
            .Title = MyNLS.GetNLString("MainForm.FileDialogTitle", NLSErr)
            .InitialDirectory = ProgOptions.PrivateConfig.LastUsedLicPath
        End With
        GetFilename = OpenFileDialog.ShowDialog
        If (GetFilename <> DialogResult.OK) Then
            Return
        End If
        Me.txtInputFile.Text = OpenFileDialog.FileName.ToString
        ' Replaces the displayed licenses with those from the file; nothing is stored until Save
        ' is pressed.
        OpenLicenseFile(OpenFileDialog.FileName.ToString)   ' open the file and check licenses
        btnSave.Focus()
        ' The parent folder is remembered and written to the user config immediately, not only
        ' when the form closes.
        ProgOptions.PrivateConfig.LastUsedLicPath = System.IO.Directory.GetParent(OpenFileDialog.FileName).FullName
        ProgOptions.SaveMyUserChanges()
    End Sub

    ''' <summary>
    ''' A typed path is accepted only if the folder exists; either way the box is then redrawn from
    ''' the stored value, so invalid text disappears.
    ''' </summary>
    Private Sub txtGlobalPref_Leave(sender As Object, e As EventArgs) Handles txtGlobalPref.Leave
        If System.IO.Directory.Exists(txtGlobalPref.Text) Then
            MyTools.SetGlobalPath(txtGlobalPref.Text)
        End If
        txtGlobalPref.Text = GetPrefPathText()
    End Sub

    Private Sub btnPreferencePath_Click(sender As Object, e As EventArgs) Handles btnPreferencePath.Click
        Dim GetSelectedPath As Windows.Forms.DialogResult

        ' Reset clears settings left from an earlier use of the shared dialog before it is opened
        ' at the current global path.
        FolderBrowserDialog.Reset()
        FolderBrowserDialog.SelectedPath = MyTools.GlobalPreferencesPath
        FolderBrowserDialog.Description = MyNLS.GetNLString("MainForm.FolderDialogTitle", NLSErr)
        GetSelectedPath = FolderBrowserDialog.ShowDialog
        If (GetSelectedPath <> DialogResult.OK) Then
            Return
        End If
        ' Only an OK result reaches this point, so the chosen folder is stored and the box shows
        ' the stored value.
        MyTools.SetGlobalPath(FolderBrowserDialog.SelectedPath)
        txtGlobalPref.Text = MyTools.SavedGlobalPreferencesPath
    End Sub

    Private Sub BtnPrefReset_Click(sender As Object, e As EventArgs) Handles BtnPrefReset.Click
        ' An empty path resets the setting, and GetPrefPathText then shows the localized default
        ' placeholder instead of a folder.
        MyTools.SetGlobalPath("")
        txtGlobalPref.Text = GetPrefPathText()
    End Sub

    Private Sub ButtonReread_Click(sender As Object, e As EventArgs) Handles btnReread.Click
        ' aus der Registry lesen
        RereadFromRegistry()
    End Sub

    ''' <summary>
    ''' Ends the whole program with End, which raises no FormClosing, so the position is saved here
    ''' first.
    ''' </summary>
    Private Sub ButtonAbbrechen_Click(sender As Object, e As EventArgs) Handles btnAbbrechen.Click
        ' Einstellungen speichern falls geändert
        SaveFormPosition()

        ' btnSave stays enabled only while there are unsaved changes (a loaded file or changed
        ' checkboxes), so it doubles as the pending-changes flag.
        If btnSave.Enabled Then
            ' Es sind neue Lizenzen geladen, fragen ob gespeichert werden soll
            If MsgBox(MyNLS.GetNLString("Save.AskSave", NLSErr), MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                ' A failed store reuses the no-admin message, because lacking rights is the
                ' failure this form expects.
                If Not StoreNewLicenses() Then
                    MsgBox(MyNLS.GetNLString("Errors.SaveNoAdmin", NLSErr), MsgBoxStyle.Exclamation)
                End If
            End If
            End
        Else
            End
        End If
    End Sub

    ''' <summary>
    ''' Stores first, then rereads even when storing failed, so the list always shows what is
    ''' actually stored.
    ''' </summary>
    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Dim result As Boolean
        result = StoreNewLicenses
        RereadFromRegistry()
        If Not result Then
            MsgBox(MyNLS.GetNLString("Errors.SaveNoAdmin", NLSErr), MsgBoxStyle.Exclamation)
            Return
        End If
        ' Reached only after a successful store; the display now matches storage, so both buttons
        ' go back to disabled.
        btnReread.Enabled = False
        btnSave.Enabled = False
    End Sub

    ''' <summary>
    ''' Shows one tool's details when a row is selected, otherwise an overview of all tools; the
    ''' info dialog is created once and its GlobalInfo list is cleared before each use.
    ''' </summary>
    Private Sub btnInfo_Click(sender As Object, e As EventArgs) Handles btnInfo.Click
        Dim TID As Integer
        Dim NumberOfCommands As Short
        Dim FailString As String = ""
        Dim LicenseString As String
        If MyTooInfoForm Is Nothing Then
            MyTooInfoForm = New ToolInfo
        End If
        MyTooInfoForm.GlobalInfo.Clear()
        MyTooInfoForm.ProgramOptions = ProgOptions
        If lvwProducts.SelectedItems.Count > 0 Then
            ' Toolinfo
            TID = CInt(lvwProducts.SelectedItems.Item(0).Tag)
            If MyTools.ContainsKey(TID) Then
                Dim ToolInfo As SEAddinToolInfo
                Dim ToolVersion As Version
                ToolInfo = MyTools.Item(TID)
                ' System.Version raises an exception for a string it cannot parse, which would
                ' stop this handler before the dialog is filled.
                ToolVersion = New Version(ToolInfo.AsmVersionNumber)
                MyTooInfoForm.Text = MyNLS.GetNLString("ToolsInfo.ToolInfo", NLSErr, {MyTools.Item(TID).AsmName})
                MyTooInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(MyNLS.GetNLString("ToolsInfo.ToolName", NLSErr), MyTools.Item(TID).ToolName))
                MyTooInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(MyNLS.GetNLString("ToolsInfo.FileVersion", NLSErr), MyTools.Item(TID).AsmVersionNumber))
                MyTooInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(MyNLS.GetNLString("ToolsInfo.ToolInternalName", NLSErr), MyTools.Item(TID).ToolShortName))
                MyTooInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(MyNLS.GetNLString("ToolsInfo.ToolDescription", NLSErr), MyTools.Item(TID).ToolDescription))
                MyTooInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(MyNLS.GetNLString("ToolsInfo.ToolID", NLSErr), MyTools.Item(TID).ToolIndex.ToString))
                MyTooInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(MyNLS.GetNLString("ToolsInfo.ToolLanguage", NLSErr), MyTools.Item(TID).DefaultLanguage))
                LicenseString = GetLicenseString(MyTools.Item(TID))
                MyTooInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(MyNLS.GetNLString("ToolsInfo.ToolLicense", NLSErr), LicenseString))
                ' Initialized with the global preferences and help paths before the help link is
                ' looked up below.
                MyTools.Item(TID).DoInitialize(Nothing, Nothing, MyTools.GlobalPreferencesPath, MyTools.HelpPath)
                Dim IsInternalTool As Boolean = (MyTools.Item(TID).ToolKeyIndex >= 100)
                Dim HelpLink As String = ""
                If IsInternalTool Then
                    HelpLink = MyTools.GetLocalHelpURL(ToolInfo.ToolShortName, ToolInfo.ToolHelpFile)
                Else
                    HelpLink = MyTools.GetCommandHelpURL(ToolInfo.ToolShortName, ToolInfo.ToolHelpFile, ToolVersion.Build, "", FailString)
                End If
                If HelpLink = "" Then
                    ' A missing link is shown as "??" followed by whatever text the lookup left in
                    ' FailString.
                    MyTooInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(MyNLS.GetNLString("ToolsInfo.GlobalNameHelp", NLSErr), "??" & FailString))
                Else
                    MyTooInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(MyNLS.GetNLString("ToolsInfo.GlobalNameHelp", NLSErr), HelpLink))
                End If
                MyTooInfoForm.HelpLink = HelpLink
                ' FailString is handed over as the start link as well, so the dialog has a
                ' fallback location when HelpLink is empty.
                MyTooInfoForm.StartLink = FailString
                ' CommandCount is narrowed to Short because the loop counter below is Short.
                NumberOfCommands = CShort(ToolInfo.CommandCount)
                MyTooInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(MyNLS.GetNLString("ToolsInfo.ToolCommands", NLSErr), NumberOfCommands.ToString))

                Dim commandlist As New List(Of ToolCommandInfoHelper)
                ' The loop reads seven parallel lists at the same index, so each of them needs at
                ' least NumberOfCommands entries; a count of zero makes the loop run zero times.
                If ToolInfo.Commands.Count > 0 Then
                    For i As Short = 0 To NumberOfCommands - 1
                        Dim CInfo As New ToolCommandInfoHelper
                        CInfo.ID = i
                        CInfo.Command = ToolInfo.Commands.Item(i)
                        CInfo.Description = ToolInfo.ToolTipTexts.Item(i)
                        CInfo.Message = ToolInfo.StatusBarTexts.Item(i)
                        CInfo.Group = ToolInfo.Groups.Item(i)
                        CInfo.Icon = ToolInfo.Icons.Item(i)
                        CInfo.Style = ToolInfo.CommandStyles.Item(i)
                        commandlist.Add(CInfo)
                    Next
                End If
                ' Wrong ID and wrong SE version are added as extra rows only when the tool reports
                ' them, so valid tools show no warning rows.
                If MyTools.Item(TID).HasValidID = False Then
                    MyTooInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(MyNLS.GetNLString("ToolsInfo.WrongToolID", NLSErr), MyTools.Item(TID).ToolIndex))
                End If
                If MyTools.Item(TID).HasValidVersion = False Then
                    MyTooInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(MyNLS.GetNLString("ToolsInfo.WrongToolVersion", NLSErr), MyTools.Item(TID).ToolSEVersion))
                End If
                ' The command list is built even when empty; SetupCommandList receives it together
                ' with the text lookup.
                MyTooInfoForm.SetupCommandList(commandlist, MyNLS)

                MyTooInfoForm.ShowDialog()
            Else
                MsgBox(MyNLS.GetNLString("ToolsInfo.ToolNotFound", NLSErr), MsgBoxStyle.Exclamation)
            End If
        Else
            ' Global Info
            Dim HelpLink As String
            ' The title placeholder is filled with an empty string because no tool name applies
            ' here.
            MyTooInfoForm.Text = MyNLS.GetNLString("ToolsInfo.ToolsInfo", NLSErr, {""})
            ' With no tools loaded only a notice is shown and the dialog does not open.
            If MyTools.Count > 0 Then
                MyTooInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(MyNLS.GetNLString("ToolsInfo.GlobalNamePath", NLSErr), MyTools.ToolPath))
                MyTooInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(MyNLS.GetNLString("ToolsInfo.GlobalNamePreferences", NLSErr), MyTools.GlobalPreferencesPath))
                ' FailString is still empty here, and the lookup may leave fallback text in it,
                ' which becomes the start link.
                HelpLink = MyTools.GetReleaseHelpURL(FailString)
                MyTooInfoForm.HelpLink = HelpLink
                MyTooInfoForm.StartLink = FailString
                MyTooInfoForm.SetupToolList(MyTools.Tools, MyNLS)
                MyTooInfoForm.ShowDialog()
            Else
                MsgBox(MyNLS.GetNLString("ToolsInfo.NoTools", NLSErr), MsgBoxStyle.Information)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Not bound with Handles; InitForm attaches it to every language menu entry it creates.
    ''' </summary>
    Private Sub ToolStripLang_Click(sender As Object, e As System.EventArgs)
        Dim langstring As String = CType(sender, ToolStripMenuItem).Tag.ToString
        ' The SE tag maps to an empty preference, which lets the tool set take its culture from SE
        ' again.
        If langstring = USE_SE_CULTURE_TAG Then langstring = ""
        MyTools.SetLanguagePreference(langstring)
        MyNLS.Language = MyTools.Culture
        ' A language change rebuilds captions, menu and list, so change handling is paused exactly
        ' as during form load.
        m_WaitForUserChanges = False
        InitForm(MyTools)
        FillForm(MyTools)
        m_WaitForUserChanges = True
    End Sub

    ''' <summary>
    ''' For a user without admin rights every click is undone before the checkbox changes; while the
    ''' code itself fills the list the flag is False and changes pass.
    ''' </summary>
    Private Sub lvwProducts_ItemCheck(sender As Object, e As System.Windows.Forms.ItemCheckEventArgs) Handles lvwProducts.ItemCheck
        If m_WaitForUserChanges And Not IsRunAsAdmin Then
            e.NewValue = e.CurrentValue
        End If
    End Sub

    ''' <summary>
    ''' Runs after a checkbox changed; a free tool, or a licensed one, marks the form as changed,
    ''' any other row is unchecked again.
    ''' </summary>
    Private Sub lvwProducts_ItemChecked(sender As Object, e As System.Windows.Forms.ItemCheckedEventArgs) Handles lvwProducts.ItemChecked
        If m_WaitForUserChanges Then
            Dim ID As Integer
            ID = CInt(e.Item.Tag)
            If MyTools.ContainsKey(ID) Then
                With MyTools.Item(ID)
                    ' Equivalent to Not NeedsLicense Or IsLicensed, so unchecking a free tool also
                    ' enables Save.
                    If (Not .NeedsLicense) Or (.NeedsLicense And .IsLicensed) Then
                        btnSave.Enabled = True
                        btnReread.Enabled = True
                    Else
                        ' Setting Checked back raises this event once more with the row unchecked;
                        ' assigning the same value again raises nothing, so the handler does not
                        ' loop.
                        e.Item.Checked = False
                    End If

                End With
            Else
                ' Rows whose tag is not a loaded tool, such as pink unknown licenses, can never
                ' stay checked.
                e.Item.Checked = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' The preferences button is enabled and highlighted only for tools that report global
    ''' preferences; a selection with an unknown key leaves the button as it was.
    ''' </summary>
    Private Sub lvwProducts_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvwProducts.SelectedIndexChanged
        Dim ID As Integer
        If lvwProducts.SelectedItems.Count > 0 Then
            ID = CInt(lvwProducts.SelectedItems.Item(0).Tag)
            If MyTools.ContainsKey(ID) Then
                BtnPreferences.Enabled = MyTools.Item(ID).ToolHasGlobalPrefs
                If BtnPreferences.Enabled Then
                    BtnPreferences.BackColor = SystemColors.MenuHighlight
                Else
                    BtnPreferences.BackColor = SystemColors.Control
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the preferences dialog only for a known tool with at least one global preference type,
    ''' and only if the dialog's own InitForm succeeded.
    ''' </summary>
    Private Sub BtnPreferences_Click(sender As Object, e As EventArgs) Handles BtnPreferences.Click
        Dim ID As Integer
        If lvwProducts.SelectedItems.Count > 0 Then
            ID = CInt(lvwProducts.SelectedItems.Item(0).Tag)
            If MyPreferencesForm Is Nothing Then
                MyPreferencesForm = New Preferences
            End If
            If MyTools.ContainsKey(ID) Then
                If MyTools.Item(ID).ToolGlobalPrefTypes.Count > 0 Then
                    MyPreferencesForm.ProgramOptions = ProgOptions
                    MyPreferencesForm.Tools = MyTools
                    MyPreferencesForm.ToolKey = ID
                    MyPreferencesForm.MsgNLS = MyNLS
                    ' Non-administrators get the dialog in read-only mode.
                    MyPreferencesForm.EditMode = IsRunAsAdmin

                    MyPreferencesForm.InitForm()
                    If MyPreferencesForm.IsInitialized Then
                        MyPreferencesForm.ShowDialog()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The per-user checkbox is usable only while the all-users message is switched on.
    ''' </summary>
    Private Sub CbxShowNewVersion_CheckedChanged(sender As Object, e As EventArgs) Handles CbxShowNewVersion.CheckedChanged
        MyTools.SetShowAllUsersVersionMessage(CbxShowNewVersion.Checked)
        CbxUserShowNewVersion.Enabled = CbxShowNewVersion.Checked
    End Sub

    Private Sub CbxUserShowNewVersion_CheckedChanged(sender As Object, e As EventArgs) Handles CbxUserShowNewVersion.CheckedChanged
        MyTools.SetShowMyVersionMessage(CbxUserShowNewVersion.Checked)
    End Sub

    ''' <summary>
    ''' Checks whether the current Windows identity is in the Administrators role; with UAC a
    ''' process that is not elevated reports False.
    ''' </summary>
    Private Function GetIsRunAsAdmin() As Boolean
        Return (New System.Security.Principal.WindowsPrincipal(System.Security.Principal.WindowsIdentity.GetCurrent)).IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator)
    End Function

    ''' <summary>
    ''' Called at load and on each language change, so it first removes the old language entries and
    ''' then sets every caption, tooltip and enabled state again.
    ''' </summary>
    Private Sub InitForm(Tools As SEAddinTools)
        Dim TitleString As String
        Dim NewToolStripItem As ToolStripMenuItem
        Dim PossibleLanguages As List(Of KeyValuePair(Of String, String))

        IsRunAsAdmin = GetIsRunAsAdmin()
        ToolStripMenuLang.DropDownItems.Clear()

        ' Get the list of possible Languages from the executable path
        PossibleLanguages = GetPossibleLanguages(Tools, MyNLS.LangFilePath)

        ' Any exception while building the menu is swallowed, leaving the entries added up to that
        ' point.
        Try
            For Each item As KeyValuePair(Of String, String) In PossibleLanguages
                NewToolStripItem = New ToolStripMenuItem
                NewToolStripItem.Text = item.Value
                NewToolStripItem.Tag = item.Key
                ' The SE entry is checked when the SE culture is in use; otherwise the entry whose
                ' tag equals MyNLS.Language is checked, so exactly one entry is normally marked.
                If item.Key = USE_SE_CULTURE_TAG Then
                    NewToolStripItem.Checked = Tools.UseCultureFromSolidEdge
                Else
                    If Not Tools.UseCultureFromSolidEdge Then
                        NewToolStripItem.Checked = (item.Key = MyNLS.Language)
                    End If
                End If
                ToolStripMenuLang.DropDownItems.Add(NewToolStripItem)
                AddHandler NewToolStripItem.Click, New EventHandler(AddressOf Me.ToolStripLang_Click)
            Next
        Catch ex As Exception

        End Try


        ' A failed title lookup falls back to the built-in English title.
        TitleString = MyNLS.GetNLString("MainForm.Title", NLSErr)
        If NLSErr > 0 Then
            TitleString = PROG_TITLE
        End If
        If IsRunAsAdmin = False Then
            AdminHint = ". " & MyNLS.GetNLString("MainForm.NoAdmin", NLSErr)
        End If
        Me.Text = TitleString & " - " & MyTools.SetupVersion.ToString &
                    "  (" & My.Application.Info.Version.ToString & ")" &
                    " " & IIf(IsRunAsAdmin, "[Admin]", "[]").ToString
        gboxPreferences.Enabled = IsRunAsAdmin
        gboxReadLicense.Enabled = IsRunAsAdmin
        ' Non-administrators see the license group text in crimson together with AdminHint.
        If Not IsRunAsAdmin Then
            gboxLicenses.ForeColor = Color.Crimson
        End If
        btnSave.Enabled = IsRunAsAdmin
        ' Tooltip setting
        ToolStripMenuLang.Text = MyNLS.GetNLString("MainForm.LanguageMenu", NLSErr)
        HelpToolStripMenuHelp.Text = MyNLS.GetNLString("MainForm.HelpMenu", NLSErr)
        LblNewVersionMessage.Text = MyNLS.GetNLString("MainForm.ShowNewVersionInSE", NLSErr)
        CbxShowNewVersion.Text = MyNLS.GetNLString("MainForm.ShowAllUsersVersionMessage", NLSErr)
        ' Both checkboxes are the inverse of the stored hidden flags.
        CbxShowNewVersion.Checked = Not Tools.IsAllUsersVersionMessageHidden
        CbxShowNewVersion.Enabled = IsRunAsAdmin
        CbxUserShowNewVersion.Text = My.User.Name
        CbxUserShowNewVersion.Checked = Not Tools.IsMyVersionMessageHidden
        CbxUserShowNewVersion.Enabled = CbxShowNewVersion.Checked
        ' A main version of 0 means no SE installation was found; then only the computer name is
        ' shown and further down opening license files is disabled.
        If Not Tools.SEMainVersion = 0 Then
            Dim NewVersionString As String = ""
            Dim NewMinorString As String = ""
            Dim NewSEVersionString As String = ""
            ' The online check runs only when a setup version with a major number above zero is
            ' known.
            If Not Tools.SetupVersion Is Nothing And Tools.SetupVersion.Major > 0 Then
                ' When newer versions exist, the minor part and the full version part are joined
                ' with ", "; if only one is set it appears alone, and the label turns red.
                If InternetHelper.NewVersionAvailable(Tools.SetupVersion, Tools.SEVersion, NewVersionString, NewMinorString) Then
                    If Not String.IsNullOrEmpty(NewMinorString) Then
                        NewSEVersionString = MyNLS.GetNLString("MainForm.NewSolidEdgeMP", NLSErr, {NewMinorString})
                    End If
                    If Not String.IsNullOrEmpty(NewVersionString) Then
                        If Not NewSEVersionString = "" Then
                            NewSEVersionString = NewSEVersionString & ", "
                        End If
                        NewSEVersionString = NewSEVersionString & MyNLS.GetNLString("MainForm.NewVersion", NLSErr, {NewVersionString})
                    End If
                    labInstalledSEVersion.ForeColor = Color.Red
                Else
                    ' A version string of "?" means no version information was available, so a
                    ' neutral text is shown and the colour is left unchanged.
                    If NewVersionString = "?" Then
                        NewSEVersionString = MyNLS.GetNLString("MainForm.NoVersionInfo", NLSErr, {NewVersionString})
                    Else
                        labInstalledSEVersion.ForeColor = Color.Green
                        NewSEVersionString = MyNLS.GetNLString("MainForm.ValidVersion", NLSErr, {NewVersionString})
                    End If
                End If
            End If
            ' NewSEVersionString stays empty when the setup version check was skipped, leaving
            ' that placeholder blank.
            labInstalledSEVersion.Text = MyNLS.GetNLString("MainForm.ComputerInfo", NLSErr, {My.Computer.Name.ToString, MyTools.SEVersion.ToString, NewSEVersionString})
        Else
            labInstalledSEVersion.Text = MyNLS.GetNLString("MainForm.ComputerInfoSEUnknown", NLSErr, {My.Computer.Name.ToString})
        End If
        gboxPreferences.Text = MyNLS.GetNLString("MainForm.GroupGlobalPreferences", NLSErr)
        txtGlobalPref.Text = GetPrefPathText()
        gboxReadLicense.Text = MyNLS.GetNLString("MainForm.GroupReadLic", NLSErr)
        txtInputFile.Text = MyNLS.GetNLString("MainForm.FileReadText", NLSErr)
        gboxLicenses.Text = MyNLS.GetNLString("MainForm.GroupLicsComputer", NLSErr) & AdminHint
        ' The "?" placeholders stay until DisplayLicenseModel writes the real license version and
        ' type.
        labVersion.Text = MyNLS.GetNLString("MainForm.LableVersion", NLSErr, {"?"})
        labLicType.Text = MyNLS.GetNLString("MainForm.LableLicType", NLSErr, {"?"})
        labVonBis.Text = ""
        ' Enter triggers Save and Escape triggers the abort button, which ends the program.
        Me.AcceptButton = btnSave
        Me.CancelButton = btnAbbrechen
        ToolTip1.SetToolTip(btnPreferencePath, MyNLS.GetNLString("MainForm.BtnGlobPathTip", NLSErr))
        BtnPrefReset.Text = MyNLS.GetNLString("MainForm.BtnResetGlobal", NLSErr)
        ToolTip1.SetToolTip(BtnPrefReset, MyNLS.GetNLString("MainForm.BtnResetGlobalTip", NLSErr))
        ToolTip1.SetToolTip(btnOpenFile, MyNLS.GetNLString("MainForm.BtnLicFileTip", NLSErr))
        btnAbbrechen.Text = MyNLS.GetNLString("MainForm.BtnAbort", NLSErr)
        ToolTip1.SetToolTip(btnAbbrechen, MyNLS.GetNLString("MainForm.BtnAbortTip", NLSErr))
        btnReread.Enabled = False
        btnReread.Text = MyNLS.GetNLString("MainForm.BtnReread", NLSErr)
        ToolTip1.SetToolTip(btnReread, MyNLS.GetNLString("MainForm.BtnRereadTip", NLSErr))
        btnSave.Enabled = False
        btnSave.Text = MyNLS.GetNLString("MainForm.BtnSave", NLSErr)
        ToolTip1.SetToolTip(btnSave, MyNLS.GetNLString("MainForm.BtnSaveTip", NLSErr))
        btnInfo.Text = MyNLS.GetNLString("MainForm.BtnInfo", NLSErr)
        ToolTip1.SetToolTip(btnInfo, MyNLS.GetNLString("MainForm.BtnInfoTip", NLSErr))
        ToolTip1.SetToolTip(BtnPreferences, MyNLS.GetNLString("MainForm.BtnPreferencesTip", NLSErr))

        ' The legend colours are the row colours DisplayLicenseModel uses: light blue licensed,
        ' wheat invalid license, light green internal free tools, light pink unknown tool.
        TextBoxLicense.Text = MyNLS.GetNLString("MainForm.ListLegendLicensed", NLSErr)
        TextBoxLicense.BackColor = Color.LightBlue
        TextBoxNoLicense.Text = MyNLS.GetNLString("MainForm.ListLegendNotLicensed", NLSErr)
        TextBoxNoLicense.BackColor = Color.Wheat
        TextBoxFree.Text = MyNLS.GetNLString("MainForm.ListLegendFree", NLSErr)
        TextBoxFree.BackColor = Color.LightGreen
        TextBoxError.Text = MyNLS.GetNLString("MainForm.ListLegendError", NLSErr)
        TextBoxError.BackColor = Color.LightPink
        If Tools.SEMainVersion = 0 Then
            btnOpenFile.Enabled = False
            labInstalledSEVersion.ForeColor = Color.DarkRed
        End If
        ' Shown again on every InitForm call, including the first one after load.
        BtnPreferences.Visible = True
    End Sub

    ''' <summary>
    ''' An empty saved path or one equal to the default is shown as a localized placeholder in
    ''' parentheses, otherwise the saved path itself.
    ''' </summary>
    Private Function GetPrefPathText() As String
        If MyTools.SavedGlobalPreferencesPath = "" Or MyTools.SavedGlobalPreferencesPath = MyTools.DefaultGlobalPreferencesPath Then
            Return String.Format("({0})", MyNLS.GetNLString("MainForm.GlobalPathDefaultText", NLSErr))
        Else
            Return MyTools.SavedGlobalPreferencesPath
        End If
    End Function

    ''' <summary>
    ''' Copies the current bounds into the private config, keeps them on a physically present screen
    ''' area, then writes the user config file.
    ''' </summary>
    Private Sub SaveFormPosition()
        With ProgOptions.PrivateConfig
            .MainFormTop = Me.Top
            .MainFormLeft = Me.Left
            .MainFormHeight = Me.Height
            .MainFormWidth = Me.Width
        End With
        ' jetzt checken dass das Fenster nicht außerhalb des physisch vorhandenen Bereichs liegt
        With ProgOptions.PrivateConfig
            WindowsForms.CorrectWindowPositions(Me, .MainFormTop, .MainFormLeft, .MainFormWidth, .MainFormHeight)
        End With
        ' Save private config to user config file
        ProgOptions.SaveMyUserChanges()
    End Sub

    ''' <summary>
    ''' Does nothing when no SE main version is known; otherwise reads the computer licenses, loads
    ''' the tools and fills the list.
    ''' </summary>
    Private Sub FillForm(Tools As SEAddinTools)
        Dim EmptyFormString As String = ""

        If Tools.SEMainVersion > 0 Then
            m_ComputerLics = New VALRETIATools_Licenses
            m_ComputerLics.ReadAllLicenses(Tools.SEMainVersion)

            ' Without a tool path the list receives the "no tools" text as error string, so it
            ' shows one message row instead of tools.
            If Tools.ToolPath = "" Then
                EmptyFormString = MyNLS.GetNLString("ToolsInfo.NoTools", NLSErr)
                MsgBox(MyNLS.GetNLString("MainForm.NoTools", NLSErr, {MyTools.ToolErrors}), MsgBoxStyle.Exclamation)
                btnInfo.Enabled = False
            Else
                ' SE tools setup
                Tools.LoadPBUSETools(Nothing, Nothing, Nothing, False, MyNLS)
                ' All errors gathered while loading the tools are shown together in one message.
                If Tools.ToolErrors <> "" Then
                    MsgBox(MyNLS.GetNLString("MainForm.ToolError", NLSErr) & vbNewLine & Tools.ToolErrors, MsgBoxStyle.Exclamation)
                End If
            End If
            ' Licenses are applied to the tools only when tools exist and the computer licenses
            ' are valid with a version above zero.
            If Not Tools.ToolPath = "" And m_ComputerLics.ValidLicenses And m_ComputerLics.LicenseVersion > 0 Then
                ' set the license caption
                gboxLicenses.Text = MyNLS.GetNLString("MainForm.GroupLicsComputer", NLSErr) & AdminHint
                Tools.SetAllToolLicenses(m_ComputerLics)
                DisplayLicenseModel(m_ComputerLics, "")        ' display them
                ' Selecting the first row raises SelectedIndexChanged, which sets the preferences
                ' button for that tool.
                lvwProducts.Items(0).Selected = True
                m_IsRegLicenses = True
            Else
                ' no licenses found
                gboxLicenses.Text = MyNLS.GetNLString("MainForm.GroupLicsComputer", NLSErr) & AdminHint
                ' The list is still filled: with an empty error string it shows the unlicensed and
                ' internal tools, with the "no tools" text it shows that message alone.
                DisplayLicenseModel(m_ComputerLics, EmptyFormString)
                m_IsRegLicenses = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Discards file licenses and user changes by clearing the tool licenses, re-reading the
    ''' computer licenses into the same object and refreshing each tool's enabled state.
    ''' </summary>
    Private Sub RereadFromRegistry()
        ' bereinige alles
        m_WaitForUserChanges = False
        ' Restores the placeholder text, since no file is shown any more.
        txtInputFile.Text = MyNLS.GetNLString("MainForm.FileReadText", NLSErr) ' "Lizenzdatei lesen"

        ClearToolLics()
        m_ComputerLics.ReadAllLicenses(MyTools.SEMainVersion)
        MyTools.SetAllToolLicenses(m_ComputerLics)
        MyTools.RefreshAllEnabled(MyTools.SEMainVersion)
        ' With a known license version nothing is pending, so both buttons go off; without one
        ' Reread stays available.
        If m_ComputerLics.LicenseVersion > 0 Then
            DisplayLicenseModel(m_ComputerLics, "")
            btnReread.Enabled = False
            btnSave.Enabled = False   ' keine Veränderung so kein speichern
        Else
            m_IsRegLicenses = True
            DisplayLicenseModel(m_ComputerLics, "")        ' display them
            btnReread.Enabled = True
            btnSave.Enabled = False
        End If
        gboxLicenses.Text = MyNLS.GetNLString("MainForm.GroupLicsComputer", NLSErr) & AdminHint
        m_WaitForUserChanges = True


    End Sub

    ''' <summary>
    ''' In file mode the file licenses are written first and the checkboxes only after that write
    ''' succeeded; a file set with version 0 is not written and the result stays False.
    ''' </summary>
    Private Function StoreNewLicenses() As Boolean
        Dim result As Boolean
        If m_IsFileLicenses Then
            ' Lese neue Lizenzen aus dem File, Version prüfen
            If m_FileLics.LicenseVersion > 0 Then
                result = m_FileLics.SaveAllLicenses
                If result Then
                    ' Checks entsprechend dem Update einschalten
                    result = SaveToolChecksToReg(MyTools)
                End If
            End If
        Else
            result = SaveToolChecksToReg(MyTools)
        End If
        ' Change handling is switched back on whatever the outcome.
        m_WaitForUserChanges = True
        Return result
    End Function

    ''' <summary>
    ''' Walks every list row and applies its checkbox to the tool with that key, but only for
    ''' internal tools (key 100 or above) or tools whose license is OK.
    ''' </summary>
    Private Function SaveToolChecksToReg(TheTools As SEAddinTools) As Boolean
        Dim result As Boolean = True
        Dim TID As Integer
        Dim SEVersion As Integer
        For i As Integer = 0 To lvwProducts.Items.Count - 1
            TID = CInt(lvwProducts.Items(i).Tag)
            Try
                If TheTools.Count > 0 And TheTools.ContainsKey(TID) Then
                    SEVersion = TheTools.Item(TID).ToolSEVersion
                    If TID >= 100 Or TheTools.Item(TID).LicenseStatus = SEAddinToolInfo.LicenseStatusEnum.LicenseOK Then
                        ' Version 0 counts as valid for every SE version; e.g. a tool built for
                        ' 219 with main version 220 is disabled regardless of its checkbox.
                        If SEVersion = 0 Or SEVersion = TheTools.SEMainVersion Then
                            ' valid version
                            TheTools.Item(TID).SetEnabled(lvwProducts.Items(i).Checked)
                        Else
                            ' wrong verion needed
                            TheTools.Item(TID).SetEnabled(False)
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try
        Next
        Return result
    End Function

    ''' <summary>
    ''' Reads and evaluates a license file; on success the file set replaces the displayed licenses
    ''' and can be saved, on failure an error row is shown and Save stays off.
    ''' </summary>
    Private Sub OpenLicenseFile(InputFile As String)
        Dim LicString As String

        ' read the file from disk and verify
        If m_FileLics Is Nothing Then
            m_FileLics = New VALRETIATools_Licenses()
        End If

        LicString = ReadLicenseFile(InputFile)
        ' Paused so the list rebuild below cannot enable Save or undo checks.
        m_WaitForUserChanges = False
        'fristly remove all existing licenses
        ClearToolLics()
        gboxLicenses.Text = MyNLS.GetNLString("MainForm.GroupLicsFile", NLSErr) & AdminHint
        ' A result above zero means the string held usable licenses for the current SE main
        ' version.
        If m_FileLics.EvaluateLicenseString(LicString, MyTools.SEMainVersion) > 0 Then
            ' The accepted set is tied to the installed main version before it is applied to the
            ' tools.
            m_FileLics.ForceSEVersion(MyTools.SEMainVersion)
            m_IsFileLicenses = True
            m_IsRegLicenses = False
            btnSave.Enabled = True    ' die geladenen Lizenzen als neu werden speicherbar
            btnReread.Enabled = True
            MyTools.SetAllToolLicenses(m_FileLics)
            DisplayLicenseModel(m_FileLics, "")
        Else
            ' Reread stays available in both branches so the user can return to the computer
            ' licenses.
            btnReread.Enabled = True
            ' Invalid license string
            gboxLicenses.Text = MyNLS.GetNLString("MainForm.GroupLicsFileError", NLSErr) & AdminHint
            ' A file made for an older SE version gets a message naming that version; any other
            ' failure gets the general invalid-file text.
            If m_FileLics.LicenseFileVersion < MyTools.SEMainVersion Then
                DisplayLicenseModel(m_FileLics, MyNLS.GetNLString("MainForm.InvalidSolidEdgeVersion", NLSErr, {m_FileLics.LicenseFileVersion.ToString}))
                btnSave.Enabled = False
            Else
                DisplayLicenseModel(m_FileLics, MyNLS.GetNLString("MainForm.NoValidLicenseFile", NLSErr))
                btnSave.Enabled = False
            End If
        End If
        m_WaitForUserChanges = True
    End Sub

    ''' <summary>
    ''' Skips leading lines that are empty or begin with ";", decrypts the first remaining line and
    ''' appends every later line prefixed with "#"; e.g. ";x", "", "V", "A", "B" give
    ''' DecryptText("V") &amp; "#A#B".
    ''' </summary>
    Public Function ReadLicenseFile(FileName As String) As String
        Dim FS As System.IO.FileStream                ' filestream um geöffnete Datei zu halten
        Dim sr As System.IO.StreamReader            'streamreader um gleichzeitig Textdateien zu öffnen und gleich einzulesen

        Dim Versions As String
        Dim Lics As String
        Dim CryptText As String
        ' Opened read-only, so a file that only allows reading can still be imported.
        FS = New System.IO.FileStream(FileName, IO.FileMode.Open, IO.FileAccess.Read)
        sr = New System.IO.StreamReader(FS)
        CryptText = ""
        Lics = ""
        ' read the beginning comment lines
        Do
            Versions = sr.ReadLine
        Loop While Versions.StartsWith(";") Or String.IsNullOrEmpty(Versions)

        Do While Not sr.EndOfStream
            Lics = Lics & "#" & sr.ReadLine
        Loop
        sr.Close()
        FS.Close()
        ' Only the first data line is decrypted; the rest is passed on unchanged.
        CryptText = MOD_Crypt.DecryptText(Versions) & Lics
        Return CryptText
    End Function

    ''' <summary>
    ''' Passing Nothing removes the license data from every tool before another set is applied.
    ''' </summary>
    Private Sub ClearToolLics()
        MyTools.SetAllToolLicenses(Nothing)
    End Sub



    ''' <summary>
    ''' Writes the license version, type and validity labels, then rebuilds lvwProducts: licensed
    ''' tools, tools lacking a valid license, then internal tools; a non-empty ErrorString shows
    ''' only that text.
    ''' </summary>
    Private Sub DisplayLicenseModel(VALRETIALics As VALRETIATools_Licenses, ErrorString As String)
        Dim newTool As ListViewItem, liclongString As String
        Dim ITO As VALRETIATools_Licenses.tLicense, SEInfo As SEAddinToolInfo
        labVersion.ForeColor = Color.Black
        If VALRETIALics.LicenseVersion = 0 Then
            labVersion.Text = MyNLS.GetNLString("MainForm.LableVersion", NLSErr, {"?"})
        Else
            ' A file version that differs from the license version is shown with the latter in
            ' double brackets, e.g. file 219 and license 220 give "219  ((220))".
            If VALRETIALics.LicenseFileVersion > 0 And Not VALRETIALics.LicenseFileVersion = VALRETIALics.LicenseVersion Then
                liclongString = VALRETIALics.LicenseFileVersion.ToString & "  (" & "(" & VALRETIALics.LicenseVersion.ToString & "))"
                labVersion.Text = MyNLS.GetNLString("MainForm.LableVersion", NLSErr, {liclongString})
            Else
                labVersion.Text = MyNLS.GetNLString("MainForm.LableVersion", NLSErr, {VALRETIALics.LicenseVersion.ToString})
            End If
            If Not VALRETIALics.ValidLicenses Then
                labVersion.Text = labVersion.Text & ":: Error"
                labVersion.ForeColor = Color.Red
            End If
        End If
        ' Unknown clears the list and still rebuilds it below; Undefined clears it and returns at
        ' once, leaving the columns as they were.
        Select Case VALRETIALics.LicenseForm
            Case VALRETIATools_Licenses.eLicenseForm.Demo
                labLicType.Text = MyNLS.GetNLString("MainForm.LableLicType", NLSErr, {VALRETIALics.LicenseFormName})
                labVonBis.Text = MyNLS.GetNLString("MainForm.LableLicDates", NLSErr, {
                                                   FormatDateTime(VALRETIALics.LicenseValidFrom, DateFormat.ShortDate),
                                                   FormatDateTime(VALRETIALics.LicenseValidTo, DateFormat.ShortDate)})
                ToolTip1.SetToolTip(labVonBis, MyNLS.GetNLString("MainForm.LableLicDaysLeft", NLSErr, {VALRETIALics.DaysToLicenseEnd(Now).ToString}))
                ' The window includes the whole last day: with an end date on the 10th, Now counts
                ' as valid until midnight starting the 11th.
                If Now >= VALRETIALics.LicenseValidFrom And Now < VALRETIALics.LicenseValidTo.AddDays(1) Then
                    labVonBis.ForeColor = Color.Green
                Else
                    labVonBis.Text = MyNLS.GetNLString("MainForm.LableTestExpired", NLSErr, {
                                                       FormatDateTime(VALRETIALics.LicenseValidFrom, DateFormat.ShortDate),
                                                       FormatDateTime(VALRETIALics.LicenseValidTo, DateFormat.ShortDate)})
                    labVonBis.ForeColor = Color.Red
                End If
            Case VALRETIATools_Licenses.eLicenseForm.Subscription
                labLicType.Text = MyNLS.GetNLString("MainForm.LableLicType", NLSErr, {VALRETIALics.LicenseFormName})
                labVonBis.Text = MyNLS.GetNLString("MainForm.LableLicSubscrDates", NLSErr, {
                                                   VALRETIALics.LicenseCount.ToString,
                                                   FormatDateTime(VALRETIALics.LicenseValidTo, DateFormat.ShortDate),
                                                   VALRETIALics.DaysToLicenseEnd(Now).ToString})
                If Now >= VALRETIALics.LicenseValidFrom And Now < VALRETIALics.LicenseValidTo.AddDays(1) Then
                    labVonBis.ForeColor = Color.Green
                Else
                    labVonBis.ForeColor = Color.Red
                End If
            Case VALRETIATools_Licenses.eLicenseForm.Normal
                labLicType.Text = MyNLS.GetNLString("MainForm.LableLicType", NLSErr, {VALRETIALics.LicenseFormName})
                labVonBis.Text = ""
            Case VALRETIATools_Licenses.eLicenseForm.Unknown
                labLicType.Text = MyNLS.GetNLString("MainForm.LableInvalidLicType", NLSErr, {": " & VALRETIALics.LicenseFormName})
                labVonBis.Text = ""
                lvwProducts.Items.Clear()
            Case VALRETIATools_Licenses.eLicenseForm.Undefined
                labLicType.Text = MyNLS.GetNLString("MainForm.LableNoLicenses", NLSErr, {VALRETIALics.LicenseForm.ToString})
                labVonBis.Text = ""
                lvwProducts.Items.Clear()
                Return
        End Select

        ' The list is always rebuilt from scratch; each rebuild starts with an empty item set.
        lvwProducts.CheckBoxes = True
        lvwProducts.View = View.Details
        lvwProducts.FullRowSelect = True
        lvwProducts.ShowItemToolTips = True
        lvwProducts.Items.Clear()
        lvwProducts.FullRowSelect = True

        ' Error mode is chosen by a non-empty ErrorString or a missing tool set; it turns
        ' checkboxes off and shows one message column.
        If ErrorString = "" And Not MyTools Is Nothing Then
            lvwProducts.Columns.Clear()
            lvwProducts.Columns.Add(MyNLS.GetNLString("MainForm.ListColName", NLSErr), MyNLS.GetNLInt("MainForm.ListColNameWidth", NLSErr), HorizontalAlignment.Left)
            lvwProducts.Columns.Add(MyNLS.GetNLString("MainForm.ListColID", NLSErr), MyNLS.GetNLInt("MainForm.ListColIDWidth", NLSErr), HorizontalAlignment.Center)
            lvwProducts.Columns.Add(MyNLS.GetNLString("MainForm.ListColVersion", NLSErr), MyNLS.GetNLInt("MainForm.ListColVersionWidth", NLSErr), HorizontalAlignment.Center)
            lvwProducts.Columns.Add(MyNLS.GetNLString("MainForm.ListColTool", NLSErr), MyNLS.GetNLInt("MainForm.ListColToolWidth", NLSErr), HorizontalAlignment.Left)
            If VALRETIALics Is Nothing Then
                labLicType.Text = MyNLS.GetNLString("MainForm.LableNoLicenses", NLSErr)
                labVonBis.Text = ""
                lvwProducts.Items.Clear()
            Else
                If Not VALRETIALics.ValidLicenses Then
                    labLicType.Text = MyNLS.GetNLString("MainForm.LableNoLicenses", NLSErr)
                    labVonBis.Text = VALRETIALics.LicenseErrorText
                    lvwProducts.Items.Clear()
                End If
            End If
            ' complete License tool list
            If VALRETIALics.ValidLicenses Then
                If VALRETIALics.DaysToLicenseEnd(Now) > 0 Then
                    ' License slots without a name are skipped; each row is tagged with the
                    ' license index, which is the tool key used elsewhere.
                    For i As Integer = 0 To VALRETIALics.MaxIndex - 1
                        ITO = VALRETIALics.License(i)
                        Dim ID As Integer
                        If Not ITO.LicName = "" Then
                            Try
                                newTool = New ListViewItem(ITO.LicName)
                                newTool.Tag = VALRETIALics.License(i).LicIndex
                                ID = ITO.LicIndex
                                newTool.SubItems.Add(ID.ToString)
                                ' A license for a tool that is not loaded gets a pink row and can
                                ' never stay checked.
                                If Not MyTools.ContainsKey(ITO.LicIndex) Then
                                    newTool.BackColor = Color.LightPink
                                    newTool.ToolTipText = MyNLS.GetNLString("MainForm.ToolNotFound", NLSErr)
                                    newTool.Checked = False
                                Else
                                    newTool.Text = MyTools.Item(ITO.LicIndex).ToolName
                                    newTool.SubItems.Add(MyTools.Item(ITO.LicIndex).ToolSEVersion.ToString)
                                    newTool.SubItems.Add(MyTools.Item(ITO.LicIndex).AsmName)
                                    newTool.Checked = MyTools.Item(ITO.LicIndex).Enabled
                                    newTool.ToolTipText = GetVersionString(MyTools.Item(ITO.LicIndex))
                                    newTool.ToolTipText = newTool.ToolTipText & vbNewLine & " " & GetLicenseString(MyTools.Item(ITO.LicIndex))

                                    ' License rows need an exact SE version match; a tool version
                                    ' of 0 does not count here, unlike the internal tools below.
                                    If MyTools.SEMainVersion = MyTools.Item(ITO.LicIndex).ToolSEVersion Then
                                        newTool.Checked = MyTools.Item(ITO.LicIndex).Enabled
                                    Else
                                        newTool.Checked = False
                                        newTool.ToolTipText = newTool.ToolTipText & vbNewLine & " " & MyNLS.GetNLString("ToolsInfo.WrongToolVersion", NLSErr, {MyTools.Item(ITO.LicIndex).ToolSEVersion.ToString})
                                        newTool.ForeColor = Color.Red
                                    End If
                                    newTool.BackColor = Color.LightBlue
                                End If
                                lvwProducts.Items.Add(newTool)
                            Catch ex As Exception

                            End Try
                        End If
                    Next
                End If
            End If
            ' Lets the window repaint between the row blocks.
            Application.DoEvents()
            ' now add all tools with SEAddinTool available
            For i As Integer = 0 To MyTools.Count - 1
                Dim SETool As SEAddinToolInfo
                SETool = MyTools.Values(i)
                SEInfo = SETool
                ' Second block: tools that need a license but do not have a valid one, always
                ' unchecked, so ItemChecked will uncheck them again if clicked.
                If SETool.NeedsLicense And Not SETool.LicenseStatus = SEAddinToolInfo.LicenseStatusEnum.LicenseOK Then
                    Try
                        newTool = New ListViewItem(SEInfo.ToolName)
                        newTool.Tag = SEInfo.ToolIndex
                        newTool.SubItems.Add(SEInfo.ToolIndex.ToString)
                        newTool.Checked = False
                        newTool.SubItems.Add(SEInfo.ToolSEVersion.ToString)
                        newTool.SubItems.Add(SEInfo.AsmName)
                        newTool.ToolTipText = GetVersionString(SETool)
                        newTool.ToolTipText = newTool.ToolTipText & vbNewLine & " " & GetLicenseString(SETool)
                        If MyTools.SEMainVersion = SEInfo.ToolSEVersion Then
                            newTool.ForeColor = Color.Gray           'cannot check this one, only Preference
                        Else
                            newTool.ToolTipText = newTool.ToolTipText & vbNewLine & " " & MyNLS.GetNLString("ToolsInfo.WrongToolVersion", NLSErr, {SEInfo.ToolSEVersion.ToString})
                            newTool.ForeColor = Color.Red
                        End If
                        ' Invalid licenses get wheat, expired ones orange; any other status keeps
                        ' the default background.
                        If SETool.LicenseStatus = SEAddinToolInfo.LicenseStatusEnum.LicenseInvalid Then
                            newTool.BackColor = Color.Wheat
                        ElseIf SETool.LicenseStatus = SEAddinToolInfo.LicenseStatusEnum.LicenseDateFail Then
                            newTool.BackColor = Color.Orange
                        End If


                        lvwProducts.Items.Add(newTool)
                    Catch ex As Exception

                    End Try
                End If
            Next
            Application.DoEvents()
            ' Internal Tool Keys above 100
            For ID As Integer = 100 To 200
                If Not MyTools.ContainsKey(ID) Then
                    Exit For
                End If
                Dim VALRETIAInfo As SEAddinToolInfo
                VALRETIAInfo = MyTools.Item(ID)
                newTool = New ListViewItem(VALRETIAInfo.ToolName)
                newTool.Tag = ID
                ' Internal tools have no license ID, so "-" fills that column.
                newTool.SubItems.Add("-")
                newTool.SubItems.Add(VALRETIAInfo.ToolSEVersion.ToString)
                newTool.Checked = MyTools.Item(ID).Enabled
                newTool.BackColor = Color.LightGreen
                newTool.ToolTipText = GetVersionString(MyTools.Item(ID))
                newTool.ToolTipText = newTool.ToolTipText & vbNewLine & " " & GetLicenseString(MyTools.Item(ID))
                newTool.SubItems.Add(VALRETIAInfo.AsmName)
                ' For internal tools a version of 0 means any SE version and keeps the enabled
                ' state.
                If MyTools.SEMainVersion = MyTools.Item(ID).ToolSEVersion Or
                    MyTools.Item(ID).ToolSEVersion = 0 Then
                    newTool.Checked = MyTools.Item(ID).Enabled
                Else
                    newTool.Checked = False
                    newTool.ToolTipText = newTool.ToolTipText & vbNewLine & " " & MyNLS.GetNLString("ToolsInfo.WrongToolVersion", NLSErr, {MyTools.Item(ID).ToolSEVersion.ToString})
                    newTool.ForeColor = Color.Red
                End If
                lvwProducts.Items.Add(newTool)
            Next
        Else
            lvwProducts.CheckBoxes = False
            lvwProducts.Columns.Clear()
            lvwProducts.Columns.Add(MyNLS.GetNLString("MainForm.ToolError", NLSErr), 340, HorizontalAlignment.Left)
            newTool = New ListViewItem(ErrorString)
            lvwProducts.Items.Add(newTool)
        End If
    End Sub

    ''' <summary>
    ''' Builds a row tooltip from the description, adding the first two comma-separated parts of
    ''' AsmVersion when there are at least two, e.g. "A,B,C" uses "A" and "B".
    ''' </summary>
    Private Function GetVersionString(TInfo As SEAddinToolInfo) As String
        Dim version As String = TInfo.AsmVersion
        Dim VersionArray() As String = version.Split(CChar(","))
        Dim tooltiptext As String = TInfo.ToolDescription
        If VersionArray.Length > 1 Then
            tooltiptext = tooltiptext & vbNewLine & vbNewLine & MyNLS.GetNLString("MainForm.ListTT", NLSErr, {VersionArray(0), VersionArray(1)})
        End If
        Return tooltiptext
    End Function

    ''' <summary>
    ''' Maps the license status to its text; tools needing no license get the "free" legend text,
    ''' and a status not listed gives an empty string.
    ''' </summary>
    Private Function GetLicenseString(TInfo As SEAddinToolInfo) As String
        Dim result As String
        If TInfo.NeedsLicense Then
            Select Case TInfo.LicenseStatus
                Case SEAddinToolInfo.LicenseStatusEnum.LicenseOK
                    result = MyNLS.GetNLString("MainForm.LicOK", NLSErr)
                Case SEAddinToolInfo.LicenseStatusEnum.LicenseNotFound
                    result = MyNLS.GetNLString("MainForm.LicNoLicense", NLSErr)
                Case SEAddinToolInfo.LicenseStatusEnum.LicenseInvalid
                    result = MyNLS.GetNLString("MainForm.LicInvalid", NLSErr)
                Case SEAddinToolInfo.LicenseStatusEnum.LicenseDateFail
                    result = MyNLS.GetNLString("MainForm.LicDate", NLSErr)
                Case SEAddinToolInfo.LicenseStatusEnum.LicenseNoTool
                    result = MyNLS.GetNLString("MainForm.LicTool", NLSErr)
                Case SEAddinToolInfo.LicenseStatusEnum.LicenseVersionFail
                    result = MyNLS.GetNLString("MainForm.LicVers", NLSErr)
                Case Else
                    result = ""
            End Select
        Else
            result = MyNLS.GetNLString("MainForm.ListLegendFree", NLSErr)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns the SE-culture entry first, then one entry per language file that loads without
    ''' error and names itself.
    ''' </summary>
    Private Function GetPossibleLanguages(Tools As SEAddinTools, DirName As String) As List(Of KeyValuePair(Of String, String))
        Dim result As New List(Of KeyValuePair(Of String, String))
        Dim MyDirInfo As New System.IO.DirectoryInfo(DirName)
        Dim FileList As IEnumerable(Of System.IO.FileInfo)
        Dim CultureString As String
        Dim MyTmpNLS As New NLS
        MyTmpNLS.AppName = My.Application.Info.AssemblyName
        MyTmpNLS.LangFilePath = My.Application.Info.DirectoryPath & "\Languages"
        Dim LangErr As Integer

        ' First find the SE current culture in list
        Dim NewItem As New KeyValuePair(Of String, String)(USE_SE_CULTURE_TAG, MyNLS.GetNLString("MainForm.SELanguage", LangErr, {Tools.CultureSE}))
        result.Add(NewItem)

        ' Now check all availaböe lanugage files
        FileList = MyDirInfo.EnumerateFiles(My.Application.Info.AssemblyName & "_lan_*.txt")
        For Each MyLanFile In FileList
            Dim startstring As Integer
            Dim endstring As Integer
            ' Example: assembly "LicMan" and file "LicMan_lan_de-DE.txt" give start 11 and first
            ' dot at 16, so the culture is "de-DE"; if the assembly name itself contains a dot,
            ' end is not past start and the file is skipped.
            startstring = (My.Application.Info.AssemblyName & "_lan_").Length
            endstring = MyLanFile.Name.IndexOf("."c)
            If startstring > 0 And endstring > startstring Then
                CultureString = MyLanFile.Name.Substring(startstring, endstring - startstring)
                ' A separate lookup loads each candidate so the active language remains unchanged.
                MyTmpNLS.Language = CultureString

                If MyTmpNLS.LastError = "" Then
                    ' The menu shows each language by its own "MainForm.Language" text; it is
                    ' added only when that lookup reports no error.
                    NewItem = New KeyValuePair(Of String, String)(CultureString, MyTmpNLS.GetNLString("MainForm.Language", LangErr, {}))
                    If LangErr = 0 Then
                        result.Add(NewItem)
                    End If
                End If
            End If
        Next
        Return result
    End Function


    Private Sub XyzToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles XyzToolStripMenuItem.Click

    End Sub
End Class
