' Shows the components of the active document together with their drawings in an ObjectListView,
' and acts on the rows the user checks: it opens drawings, fetches them from the managed store,
' shows only the checked occurrences, filters by type and limits assembly depth. SetDialogInfo
' must supply the command handler before Load, because Load and InitForm use it at once. When the
' form becomes visible, FillFormInfo reads the document through ReadDataFromSE and fills the list,
' and ButtonsEnable then enables the toolbar. Hiding and closing write the geometry back into the
' shared DialogDisplayInformation, and closing also saves the list state and options.
Imports System.Runtime.InteropServices
Imports System.Xml.XPath
Imports log4net
Imports log4net.Appender
Imports BrightIdeasSoftware
Imports VALRETIA.Framework

Public Class ModelsAndDrafts
    Implements IDialog

#Region "Member Data"

    ''' <summary>
    ''' Holds position, size and the floating flag. Load reads it; hiding and closing write it back.
    ''' SetDialogInfo replaces the whole object.
    ''' </summary>
    Private _DialogInfo As IDialog.DialogDisplayInformation = New IDialog.DialogDisplayInformation

    Private _ToolCommandHandler As CommandHandler
    ''' <summary>
    ''' Set only from FillFormInfo's result, so it is True only after at least one model was parsed.
    ''' It stops each show from reading again, and closing resets it so the next show reads afresh.
    ''' </summary>
    Private _FormDataLoaded As Boolean = False


#End Region

    ''' <summary>
    ''' Must be called before Load, since Load and InitForm use _ToolCommandHandler. It always
    ''' forces floating mode, whatever the caller passed in.
    ''' </summary>
    Friend Sub SetDialogInfo(ByVal CHandler As CommandHandler, ByVal DInfo As IDialog.DialogDisplayInformation) Implements IDialog.SetDialogInfo
        _ToolCommandHandler = CHandler
        _DialogInfo = DInfo
        _DialogInfo.DialogFloating = True
        Dim Options As ToolPrivateOptions = CHandler.ToolOptions.PrivateConfig

    End Sub

    ''' <summary>
    ''' Returns the same object the form updates on hide and close, so the caller sees the latest
    ''' geometry.
    ''' </summary>
    Friend Function GetDialogInfo(ByVal CHandler As CommandHandler) As IDialog.DialogDisplayInformation Implements IDialog.GetDialogInfo
        Return _DialogInfo
    End Function

    ''' <summary>
    ''' Reads the document again whatever _FormDataLoaded says. The result is discarded, so the
    ''' loaded flag stays as it was.
    ''' </summary>
    Public Sub UpdateFormDisplay() Implements IDialog.UpdateFormDisplay
        FillFormInfo(VALRETIATool.ManagedMode)
    End Sub

    ''' <summary>
    ''' InitForm assigns a new instance. Because the field is WithEvents, the Handles clauses move
    ''' to each new instance.
    ''' </summary>
    Friend WithEvents Elements As ElementData

#Region "GUI Members"

    ''' <summary>
    ''' Order matters here: InitForm creates Elements and fills the controls before the saved
    ''' geometry is applied.
    ''' </summary>
    Private Sub Form_ModelsAndDrafts_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim NLSID As Integer
        Me.Text = _ToolCommandHandler.ToolNls.GetNLString("Cmd1.CmdText", NLSID)
        ' When the lookup reports a nonzero id, a fixed title replaces the returned text. InitForm
        ' then sets Me.Text again from Cmd1.FormTitle.
        If NLSID > 0 Then Me.Text = "Drawing Finder"
        InitForm(VALRETIATool.ManagedMode)
        With _DialogInfo
            WindowsFormHelper.SetFormMode(Me, _ToolCommandHandler.SEApplication, False, .DialogFloating, .Left, .Top)
            Me.Width = .Width
            Me.Height = .Height
        End With
    End Sub

    ''' <summary>
    ''' Saves geometry and list-column state, persists user options, then advances the command
    ''' handler's behavior state with the Next transition.
    ''' </summary>
    Private Sub Form_ModelsAndDrafts_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        With _DialogInfo
            WindowsFormHelper.GetCurrentLocation(Me, _ToolCommandHandler.SEApplication, .DialogFloating, .Left, .Top)
            .Width = Me.Width
            .Height = Me.Height
        End With
        ' Cleared so that a later show of this form reads the document again.
        _FormDataLoaded = False
        ObjectListViewHelper.SaveState(VALRETIATool.ManagedMode, ObjectListView1, _ToolCommandHandler.ToolOptions)
        _ToolCommandHandler.ToolOptions.SaveMyUserChanges()
        _ToolCommandHandler.BehaviorHnd.SwitchState(BehaviorHandler.SwitchTransition.[Next], 0)

    End Sub

    Private Sub ModelsAndDrafts_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        ' The status label takes 60 % of the strip. For example, a 500 px strip gives a 300 px
        ' label.
        StatusInfo.Width = CInt(StatusStrip1.Width * 0.6)
    End Sub

    Private Sub ModelsAndDrafts_VisibleChanged(sender As Object, e As EventArgs) Handles MyBase.VisibleChanged
        If Me.Visible Then
            AddHandler Elements.IncrementProgress, AddressOf Elements_AdvanceProgress
            AddHandler Elements.SetProgressMax, AddressOf Elements_SetProgressMax
            ' Reads only on the first show after Load or close. Later shows reuse the list until
            ' Reread is used.
            If Not _FormDataLoaded Then
                _FormDataLoaded = FillFormInfo(VALRETIATool.ManagedMode)
            End If
        Else
            RemoveHandler Elements.IncrementProgress, AddressOf Elements_AdvanceProgress
            RemoveHandler Elements.SetProgressMax, AddressOf Elements_SetProgressMax
            ' Geometry is also captured on hide, so GetDialogInfo is current even if the form is
            ' never closed.
            With _DialogInfo
                WindowsFormHelper.GetCurrentLocation(Me, _ToolCommandHandler.SEApplication, .DialogFloating, .Left, .Top)
                .Width = Me.Width
                .Height = Me.Height
            End With
        End If
    End Sub

    Private Sub ListMenuAllOn_Click(sender As Object, e As EventArgs) Handles ListMenuAllOn.Click
        ObjectListView1.CheckAll()
    End Sub

    ''' <summary>
    ''' Checks exactly the rows that have a draft and unchecks the rest. Each list object is cast to
    ''' DisplayModelInfo.
    ''' </summary>
    Private Sub ListMenuAllDftOn_Click(sender As Object, e As EventArgs) Handles ListMenuAllDftOn.Click
        Dim modelInfo As DisplayModelInfo
        For Each listObject In ObjectListView1.Objects
            modelInfo = CType(listObject, DisplayModelInfo)
            If modelInfo.HasDraft Then
                ObjectListView1.CheckObject(listObject)
            Else
                ObjectListView1.UncheckObject(listObject)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The inverse of the draft selection: only rows without a draft stay checked.
    ''' </summary>
    Private Sub ListMenuAllNoDftOn_Click(sender As Object, e As EventArgs) Handles ListMenuAllNoDftOn.Click
        Dim modelInfo As DisplayModelInfo
        For Each listObject In ObjectListView1.Objects
            modelInfo = CType(listObject, DisplayModelInfo)
            If modelInfo.HasDraft Then
                ObjectListView1.UncheckObject(listObject)
            Else
                ObjectListView1.CheckObject(listObject)
            End If
        Next
    End Sub

    Private Sub ListMenuAllOff_Click(sender As Object, e As EventArgs) Handles ListMenuAllOff.Click
        ObjectListView1.UncheckAll()
    End Sub

    ''' <summary>
    ''' Toggles each row on its own, so a mixed selection is inverted rather than set uniformly.
    ''' </summary>
    Private Sub ListMenuToggle_Click(sender As Object, e As EventArgs) Handles ListMenuToggle.Click
        For Each listObject In ObjectListView1.Objects
            ObjectListView1.ToggleCheckObject(listObject)
        Next
    End Sub

    ''' <summary>
    ''' Queues the checked drawings for opening, then hides the form and ends the command. In
    ''' TeamcenterLoggedIn mode, each missing drawing is first fetched into the local cache. With
    ''' nothing checked, the buttons are simply enabled again.
    ''' </summary>
    Private Sub TSBOpenDraft_Click(sender As Object, e As EventArgs) Handles TSBOpenDraft.Click
        ButtonsEnable(False, False)
        Dim FileList As List(Of DisplayModelInfo) = ObjectListViewHelper.GetCheckedDraftModelInfos(ObjectListView1)
        Dim ModelInfo As BaseModelInfo
        Dim DraftInfo As BaseFileInfo = Nothing
        If FileList.Count > 0 Then
            InitProgressBar(FileList.Count)
            For Each t As DisplayModelInfo In FileList
                ' The bar starts at 0 with a maximum of FileList.Count, so the last file brings it
                ' exactly to the maximum.
                ProcessProgress.Value = ProcessProgress.Value + 1
                ModelInfo = Elements.GetModelByDisplayInfo(t)
                DraftInfo = Elements.GetDependentModelByDisplayInfo(t)
                If VALRETIATool.ManagedMode = ModelInfoFactory.EManagedMode.TeamcenterLoggedIn Then
                    LoadTcFileToCache(VALRETIATool.SEApplication, ModelInfo, DraftInfo)
                End If
                ' Only files that exist after the cache step are queued. Outside managed mode,
                ' that means drawings already on disk.
                AddToPostActionList(DraftInfo)
            Next
            ProcessProgress.Visible = False
            ' The form is hidden before TerminateCommand, and any exception from ending the
            ' command is caught.
            Try
                Me.Hide()
                _ToolCommandHandler.Parent.TerminateCommand()
            Catch ex As Exception
            End Try
        Else
            ButtonsEnable(_FormDataLoaded, Elements.TopIsAssembly)
        End If
    End Sub

    ''' <summary>
    ''' Fetches the checked drawings into the cache without opening them, then refills the list so
    ''' draft information reflects the new files. The work happens only in TeamcenterLoggedIn mode,
    ''' but the buttons are enabled again in every mode.
    ''' </summary>
    Private Sub TSBLoadDraft_Click(sender As Object, e As EventArgs) Handles TSBLoadDraft.Click
        ButtonsEnable(False, False)
        If VALRETIATool.ManagedMode = ModelInfoFactory.EManagedMode.TeamcenterLoggedIn Then
            Dim FileList As List(Of DisplayModelInfo) = ObjectListViewHelper.GetCheckedDraftModelInfos(ObjectListView1)
            Dim ModelInfo As BaseModelInfo
            Dim DraftInfo As BaseFileInfo = Nothing
            InitProgressBar(FileList.Count)
            For Each t As DisplayModelInfo In FileList
                ProcessProgress.Value = ProcessProgress.Value + 1
                ModelInfo = Elements.GetModelByDisplayInfo(t)
                DraftInfo = Elements.GetDependentModelByDisplayInfo(t)
                If Not IsNothing(DraftInfo) Then
                    LoadTcFileToCache(VALRETIATool.SEApplication, ModelInfo, DraftInfo)
                    ' In this mode the model is expected to be a TeamcenterModelInfo. Rereading
                    ' updates its draft data before the list is refilled.
                    CType(ModelInfo, TeamcenterModelInfo).RereadDraftInfo(VALRETIATool.SEApplication)
                End If
            Next
            ObjectListViewHelper.FillListViewData(VALRETIATool.ManagedMode, Elements, ObjectListView1)
            ProcessProgress.Visible = False
        End If
        ButtonsEnable(_FormDataLoaded, Elements.TopIsAssembly)
    End Sub

    ''' <summary>
    ''' Collects the distinct model-file keys of the checked rows and passes them to
    ''' ChangeOccurrenceVisibility. Screen updating is off while this runs, and it only acts when
    ''' the top document is an assembly.
    ''' </summary>
    Private Sub TSBShowMarked_Click(sender As Object, e As EventArgs) Handles TSBShowMarked.Click
        ButtonsEnable(False, False)
        _ToolCommandHandler.SEApplication.ScreenUpdating = False
        Dim CheckedModelInfos As List(Of DisplayModelInfo) = ObjectListViewHelper.GetCheckedModelInfos(ObjectListView1)
        Try
            If CheckedModelInfos.Count > 0 Then
                If Elements.TopIsAssembly Then
                    ' The bar is sized to the whole element dictionary rather than to the number
                    ' of checked rows.
                    InitProgressBar(Elements.ElementDict.Count)
                    Dim CheckedAssyOccurrences As New List(Of String)
                    For Each ModelInfo In CheckedModelInfos
                        Dim ModelData As BaseModelInfo = Elements.GetModelByDisplayInfo(ModelInfo)
                        ' Deduplicates by key. Two checked rows of the same file produce one
                        ' entry.
                        If Not CheckedAssyOccurrences.Contains(ModelData.ModelFile.Key) Then CheckedAssyOccurrences.Add(ModelData.ModelFile.Key)
                    Next
                    Elements.ChangeOccurrenceVisibility(CheckedAssyOccurrences)
                End If
            End If
        Catch ex As Exception
        End Try
        ' Placed after the Try block, so screen updating comes back even when the visibility
        ' change throws.
        _ToolCommandHandler.SEApplication.ScreenUpdating = True
        ProcessProgress.Visible = False
        ButtonsEnable(True, Elements.TopIsAssembly)
    End Sub

    ''' <summary>
    ''' Reads the document again using the currently chosen depth. The Reread button stays off until
    ''' the level selection differs again.
    ''' </summary>
    Private Sub TSBReread_Click(sender As Object, e As EventArgs) Handles TSBReread.Click
        FillFormInfo(VALRETIATool.ManagedMode)
        TSBReread.Enabled = False
        ChangeFilterButton(TSBFilter, ModelFilter.FilterOn)
    End Sub


    ''' <summary>
    ''' Gates the toolbar. Open needs at least one found drawing, and Load needs TeamcenterLoggedIn
    ''' mode. Show, filter, levels and reread are touched only for assemblies, so for a part they
    ''' keep their earlier disabled state.
    ''' </summary>
    Private Sub ButtonsEnable(ByVal DoEnable As Boolean, ByVal IsAsm As Boolean)
        If DoEnable Then
            Dim FoundDrawings As Integer = Elements.GetDraftCount()
            TSBOpenDraft.Enabled = FoundDrawings > 0
            TSBLoadDraft.Enabled = VALRETIATool.ManagedMode = ModelInfoFactory.EManagedMode.TeamcenterLoggedIn
            If IsAsm Then
                TSBShowMarked.Enabled = True
                ' Filtering makes sense only with more than one element type to choose from.
                TSBFilter.Enabled = ModelFilter.DisplayTypes.Count > 1
                TSComboLevels.Enabled = True
                ' Reread is offered when the requested depth differs from the displayed one. For
                ' example, displayed 1 and requested 3 enables it.
                If ObjectListViewHelper.CurrentDisplayedAsmLevels = Elements.MaximalAsmLevelToRead Then
                    TSBReread.Enabled = False
                Else
                    TSBReread.Enabled = True
                End If
            End If
        Else
            TSBOpenDraft.Enabled = False
            TSBLoadDraft.Enabled = False
            TSBShowMarked.Enabled = False
            TSBFilter.Enabled = False
            TSComboLevels.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The split button's main part flips filtering as a whole and rebuilds the list.
    ''' </summary>
    Private Sub TSSBFilter_ButtonClick(sender As Object, e As EventArgs) Handles TSBFilter.ButtonClick
        ModelFilter.FilterOn = Not ModelFilter.FilterOn
        ChangeFilterButton(TSBFilter, ModelFilter.FilterOn)
        ObjectListViewHelper.FillListViewData(VALRETIATool.ManagedMode, Elements, ObjectListView1)
    End Sub

    ''' <summary>
    ''' A type item toggles its membership in ModelFilter.FilterTypes. A True result shows the
    ''' Uncheck image, matching InitFilterDropDown, where FilterTypes members are unchecked. Any
    ''' non-empty FilterTypes forces filtering on. The list is rebuilt only while filtering is on.
    ''' </summary>
    Private Sub FilterDropDown_Click(sender As Object, e As EventArgs)
        Try
            Dim MenuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            If ToggleTypeFilter(MenuItem.Text) Then
                MenuItem.Image = My.Resources.Uncheck
            Else
                MenuItem.Image = My.Resources.Check
            End If
            If ModelFilter.FilterTypes.Count > 0 Then
                ModelFilter.FilterOn = True
            End If
            If ModelFilter.FilterOn Then
                ObjectListViewHelper.FillListViewData(VALRETIATool.ManagedMode, Elements, ObjectListView1)
            End If
            ChangeFilterButton(TSBFilter, ModelFilter.FilterOn)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sets the localized caption and icon for the given filter state. The button's state is not
    ''' changed here.
    ''' </summary>
    Private Sub ChangeFilterButton(ByVal Btn As ToolStripSplitButton, ByVal FilterOn As Boolean)
        Dim nlsid As Integer
        If FilterOn Then
            Btn.Text = _ToolCommandHandler.ToolNls.GetNLString("Cmd1.FilterOn", nlsid)
            Btn.Image = My.Resources.filterON
        Else
            Btn.Text = _ToolCommandHandler.ToolNls.GetNLString("Cmd1.FilterOff", nlsid)
            Btn.Image = My.Resources.filterOFF
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the drop-down only when there are at least two types: a header item, a separator,
    ''' then one item per type tagged "TF:" plus the type name. The header and separator get no tag,
    ''' so InitFilterDropDownEvents skips them.
    ''' </summary>
    Public Sub InitFilterDropDown(ByVal SplitBnt As ToolStripSplitButton, ByVal UseNLS As VALRETIA.Framework.Text.NLS)
        Dim nlsid As Integer
        Dim NewItem As ToolStripMenuItem
        If ModelFilter.DisplayTypes.Count > 1 Then
            SplitBnt.DropDownItems.Clear()
            SplitBnt.DropDownItems.Add(UseNLS.GetNLString("Cmd1.FilterTypes", nlsid))
            SplitBnt.DropDownItems.Add("-")
            For Each ElType As String In ModelFilter.DisplayTypes
                NewItem = CType(SplitBnt.DropDownItems.Add(ElType), ToolStripMenuItem)
                NewItem.Image = My.Resources.Check
                If ModelFilter.FilterTypes.Contains(ElType) Then
                    NewItem.Image = My.Resources.Uncheck
                End If
                NewItem.Tag = "TF:" & ElType
            Next
        End If

    End Sub

    ''' <summary>
    ''' Attaches the click handler only to items whose tag starts with "TF", which are the per-type
    ''' entries.
    ''' </summary>
    Private Sub InitFilterDropDownEvents()
        For Each Titem In TSBFilter.DropDownItems
            If Titem.tag IsNot Nothing Then
                If Titem.Tag.ToString.StartsWith("TF") Then
                    AddHandler (CType(Titem, ToolStripDropDownItem)).Click, AddressOf FilterDropDown_Click
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' True means the type is now shown unchecked in the drop-down, as FilterDropDown_Click uses
    ''' it.
    ''' </summary>
    Public Function ToggleTypeFilter(ByVal FilterName As String) As Boolean
        Return ModelFilter.ToggleFilterType(FilterName)
    End Function

    ''' <summary>
    ''' Maps the combo's fixed entries to depths: index 0 gives 1, index 1 gives 2, index 2 gives 3,
    ''' and index 3 (all levels) gives 0. Index -1 means typed text, which is parsed as a number.
    ''' </summary>
    Private Sub TSComboLevels_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TSComboLevels.SelectedIndexChanged
        Select Case TSComboLevels.SelectedIndex
            Case -1
                Try
                    Elements.MaximalAsmLevelToRead = CInt(TSComboLevels.Text)
                Catch ex As Exception
                    ' Wahrscheinlich ein Buchstabe
                    Elements.MaximalAsmLevelToRead = 1
                End Try
            Case 0
                Elements.MaximalAsmLevelToRead = 1
            Case 1
                Elements.MaximalAsmLevelToRead = 2
            Case 2
                Elements.MaximalAsmLevelToRead = 3
            Case 3
                Elements.MaximalAsmLevelToRead = 0
        End Select
        ' Offers Reread only when the new depth differs from the depth shown in the list.
        If Elements.MaximalAsmLevelToRead <> ObjectListViewHelper.CurrentDisplayedAsmLevels Then
            TSBReread.Enabled = True
        Else
            TSBReread.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Handles typed text when focus leaves. Non-numeric text resets the index to 0, which through
    ''' SelectedIndexChanged sets depth 1. This handler only enables Reread and never disables it.
    ''' </summary>
    Private Sub TSComboLevels_Leave(sender As Object, e As EventArgs) Handles TSComboLevels.Leave
        If TSComboLevels.SelectedIndex < 0 Then
            Try
                Elements.MaximalAsmLevelToRead = CInt(TSComboLevels.Text)
                If Elements.MaximalAsmLevelToRead <> ObjectListViewHelper.CurrentDisplayedAsmLevels Then
                    TSBReread.Enabled = True
                End If
            Catch ex As Exception
                TSComboLevels.SelectedIndex = 0
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Normal colour when all levels were parsed, dark orange when the depth was limited. The
    ''' displayed level count fills the tooltip text, with a separate text for exactly one level.
    ''' </summary>
    Private Sub UpdateLevelColor(ByVal AllLevelsShown As Boolean)
        Dim nlsId As Integer
        With _ToolCommandHandler.ToolNls
            If AllLevelsShown Then
                TSLabelLevels.ForeColor = System.Drawing.SystemColors.ControlText
                If ObjectListViewHelper.CurrentDisplayedAsmLevels = 1 Then
                    TSLabelLevels.ToolTipText = .GetNLString("Cmd1.TTipLevelAll1", nlsId, CStr(ObjectListViewHelper.CurrentDisplayedAsmLevels))
                Else
                    TSLabelLevels.ToolTipText = .GetNLString("Cmd1.TTipLevelAllN", nlsId, CStr(ObjectListViewHelper.CurrentDisplayedAsmLevels))
                End If
            Else
                TSLabelLevels.ForeColor = System.Drawing.Color.DarkOrange
                TSLabelLevels.ToolTipText = .GetNLString("Cmd1.TTopLevelLimited", nlsId, CStr(ObjectListViewHelper.CurrentDisplayedAsmLevels))
            End If
        End With
    End Sub

    ''' <summary>
    ''' Update() repaints at once, because the following work blocks the UI thread.
    ''' </summary>
    Friend Sub InitProgressBar(ByVal Max As Integer)
        ProcessProgress.Minimum = 0
        ProcessProgress.Maximum = Max
        ProcessProgress.Value = 0
        ProcessProgress.Visible = True
        Update()
    End Sub

    ''' <summary>
    ''' Raised by ElementData while reading, so it can resize the bar to its own step count.
    ''' </summary>
    Protected Sub Elements_SetProgressMax(ByVal UpperLimit As Integer) Handles Elements.SetProgressMax
        InitProgressBar(UpperLimit)
        Refresh()
    End Sub

    ''' <summary>
    ''' Always advances by one, whatever incr is. At the maximum it wraps to 0, so with a maximum of
    ''' 50 the 51st call restarts the bar. Calls are ignored while the bar is hidden.
    ''' </summary>
    Protected Sub Elements_AdvanceProgress(ByVal incr As Integer) Handles Elements.IncrementProgress
        If ProcessProgress.Visible Then
            Try
                If ProcessProgress.Value < ProcessProgress.Maximum Then
                    ProcessProgress.Value += 1
                Else
                    Refresh()
                    ProcessProgress.Value = 0
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Creates a new ElementData, sets up the list view and disables the toolbar. It then localizes
    ''' labels, menus and tooltips and passes the element name and status names to Elements.
    ''' </summary>
    Private Sub InitForm(ByVal managedMode As ModelInfoFactory.EManagedMode)
        StatusInfo.Text = ""
        Dim nlsid As Integer
        Me.Text = _ToolCommandHandler.ToolNls.GetNLString("Cmd1.FormTitle", nlsid)
        Elements = New ElementData
        ObjectListViewHelper.InitListView(managedMode, ObjectListView1, _ToolCommandHandler.ToolOptions, _ToolCommandHandler.ToolNls)
        ButtonsEnable(False, False)
        With _ToolCommandHandler.ToolNls
            TSLabelFilter.Text = .GetNLString("Cmd1.Filter", nlsid)
            TSLabelLevels.Text = .GetNLString("Cmd1.Levels", nlsid)
            TSLabelLevels.BackColor = SystemColors.Control
            ' The fourth entry is the localized all-levels text. SelectedIndexChanged maps it to
            ' depth 0.
            TSComboLevels.Items.AddRange(New String() {"1", "2", "3", .GetNLString("Cmd1.AllLevels", nlsid)})
            ' Setting the index raises SelectedIndexChanged, which sets MaximalAsmLevelToRead to
            ' 1.
            TSComboLevels.SelectedIndex = 0
            ' Disabled explicitly after the index change above, which may have enabled it.
            TSBReread.Enabled = False
            ObjectListViewHelper.CurrentDisplayedAsmLevels = 0

            ContextMenuStrip1.Items("ListMenuAllOn").Text = .GetNLString("Cmd1.CtxMenuListSelectAll", nlsid)
            ContextMenuStrip1.Items("ListMenuAllNoDftOn").Text = .GetNLString("Cmd1.CtxMenuListSelectNoDft", nlsid)
            ContextMenuStrip1.Items("ListMenuAllDftOn").Text = .GetNLString("Cmd1.CtxMenuListSelectDft", nlsid)
            ContextMenuStrip1.Items("ListMenuAllOff").Text = .GetNLString("Cmd1.CtxMenuListUnselectAll", nlsid)
            ContextMenuStrip1.Items("ListMenuToggle").Text = .GetNLString("Cmd1.CtxMenuListSelectToggle", nlsid)

            TSBOpenDraft.ToolTipText = .GetNLString("Cmd1.TTipOpen", nlsid)
            TSBLoadDraft.ToolTipText = .GetNLString("Cmd1.TTipLoad", nlsid)
            TSBShowMarked.ToolTipText = .GetNLString("Cmd1.TTipShowOnly", nlsid)
            TSBFilter.ToolTipText = .GetNLString("Cmd1.TTipFilter", nlsid)
            TSBReread.ToolTipText = .GetNLString("Cmd1.TTipRefresh", nlsid)

            Elements.StandardElementDisplayName = .GetNLString("Cmd1.StdElementName", nlsid)
            ' Adds the localized names for keys Cmd1.Status0 to Cmd1.Status6, seven entries in
            ' index order.
            For i As Integer = 0 To 6
                Elements.SEStatusNames.Add(.GetNLString("Cmd1.Status" & i.ToString, nlsid))
            Next
        End With

        ModelFilter.FilterOn = False
        ChangeFilterButton(TSBFilter, ModelFilter.FilterOn)

        StatusInfo.Text = VALRETIATool.ConnectionMessage
        ProcessProgress.Visible = False
    End Sub

    ''' <summary>
    ''' Initializes the type filter and, if ElementData reports the performance limit is reached,
    ''' asks whether to skip activation. It then clears the list and reads the document. List
    ''' filling, button enabling and the filter drop-down happen only when something was parsed. The
    ''' level colour is always updated. The result feeds _FormDataLoaded.
    ''' </summary>
    Private Function FillFormInfo(ByVal ManagedMode As ModelInfoFactory.EManagedMode) As Boolean
        Dim ParsedModels As Integer
        ModelFilter.InitModelFilter(ManagedMode, _ToolCommandHandler.SEApplication)
        If Elements.CheckPerformanceLimit(_ToolCommandHandler.SEApplication, ManagedMode, Elements.MaximalAsmLevelToRead) Then
            AskPerformance()
        End If
        ObjectListView1.Items.Clear()
        Dim EnableFunctions As Boolean
        ParsedModels = ReadDataFromSE(ManagedMode, _ToolCommandHandler.SEApplication, Elements, EnableFunctions)
        ' Adds the types actually found in the read elements to the filter's list, before
        ' InitFilterDropDown builds its items from it.
        ModelFilter.AddFoundTypesInAssembly(Elements)
        If ParsedModels > 0 Then
            ObjectListViewHelper.FillListViewData(ManagedMode, Elements, ObjectListView1)
            ButtonsEnable(EnableFunctions, Elements.TopIsAssembly)
            InitFilterDropDown(TSBFilter, _ToolCommandHandler.ToolNls)
            InitFilterDropDownEvents()
        End If
        UpdateLevelColor(Elements.AllLevelsParsed)
        Return ParsedModels > 0
    End Function

    ''' <summary>
    ''' A Yes answer sets DoNotActivateOccurences. A No answer leaves the current value unchanged.
    ''' </summary>
    Private Sub AskPerformance()
        Dim nlsid As Integer
        If MsgBox(_ToolCommandHandler.ToolNls.GetNLString("MessageText.MessageActivateParts", nlsid), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, VALRETIAToolInfo.ToolName) = MsgBoxResult.Yes Then
            Elements.DoNotActivateOccurences = True
        End If

    End Sub

    ''' <summary>
    ''' Sets the top document, then reads assembly elements with screen updating off. A non-assembly
    ''' document counts as one parsed model with functions enabled. For an assembly, functions are
    ''' enabled only if models were parsed and the document is not in-place activated.
    ''' </summary>
    Private Function ReadDataFromSE(ByVal ManagedMode As ModelInfoFactory.EManagedMode, ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal Elements As ElementData, ByRef EnableFunctions As Boolean) As Integer
        Dim ParsedModels As Integer = 0
        Elements.SetTopDocument(SEAppl, VALRETIATool.SolidEdgeVersion, ManagedMode)
        EnableFunctions = False
        ' Starts at 1 so a non-assembly document reports one displayed level. Assemblies overwrite
        ' it with the parsed depth.
        ObjectListViewHelper.CurrentDisplayedAsmLevels = 1
        If Elements.TopIsAssembly Then
            ' The bar starts with 50 steps. SetProgressMax may resize it, and
            ' Elements_AdvanceProgress wraps it to zero at the maximum.
            InitProgressBar(50)
            SEAppl.ScreenUpdating = False
            ParsedModels = Elements.ReadAssemblyElements(SEAppl)
            ' Screen updating and interactivity are restored right after reading, before the
            ' results are evaluated.
            SEAppl.ScreenUpdating = True
            SEAppl.Interactive = True
            If ParsedModels > 0 And Not Elements.DocumentIsInplaceActivated Then EnableFunctions = True
            ObjectListViewHelper.CurrentDisplayedAsmLevels = Elements.ParsedAssemblyLevels
        Else
            ParsedModels = 1

            EnableFunctions = True
        End If
        ProcessProgress.Visible = False
        Return ParsedModels
    End Function

    ''' <summary>
    ''' Checks out the model's item and revision only when the drawing file is not yet on disk.
    ''' Exceptions are caught, so one failed download does not stop the loop in the callers.
    ''' </summary>
    Private Sub LoadTcFileToCache(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal MInfo As BaseModelInfo, ByVal FInfo As BaseFileInfo)
        If Not FInfo.FileExists Then
            Try
                If Not FInfo.FileExists Then
                    SEAppl.SolidEdgeTCE.CheckOutDocumentsFromTeamCenterServer(MInfo.ItemID, MInfo.RevID, True, FInfo.FileName, 1)
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Records the drawing's full path in ToolBase.ToolPostActionInfo and sets DoPostAction,
    ''' instead of opening it here. Missing files are skipped, so a failed download never queues a
    ''' path.
    ''' </summary>
    Private Sub AddToPostActionList(ByVal FInfo As BaseFileInfo)
        If FInfo.FileExists Then
            Try
                If FInfo.FileExists Then
                    ToolBase.ToolPostActionInfo.DoPostAction = True
                    ToolBase.ToolPostActionInfo.DraftsToOpen.Add(FInfo.FullFileName)
                End If
            Catch ex As Exception
            End Try
        End If

    End Sub

End Class
