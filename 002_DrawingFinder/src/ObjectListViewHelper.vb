' Sets up and fills an ObjectListView with rows from ElementData.GenerateDisplayList, and reads
' back the rows the user checked. InitListView builds the columns from three parallel definitions:
' the aspect names, the localisation indices and the EColumns enum. It then attaches the row and
' cell formatting handlers and restores the saved column widths. SaveState is its counterpart: it
' stores the widths and removes the handlers, so pairing the two calls keeps handlers from being
' attached twice. Row colours show whether a draft file exists and its checkout state.
Imports BrightIdeasSoftware

Module ObjectListViewHelper
    Private DisplList As List(Of DisplayModelInfo)
    Friend CurrentDisplayedAsmLevels As Integer

    Friend Sub InitListView(ByVal Mode As ModelInfoFactory.EManagedMode,
                            ByRef LV As ObjectListView,
                            ByVal MyOptions As MyProgramOptions,
                            ByVal UseNLS As VALRETIA.Framework.Text.NLS)
        LV.CheckBoxes = True
        LV.FullRowSelect = True
        LV.ShowGroups = False

        Dim ColNLIndex As Integer
        LV.AllColumns.Clear()
        Dim NewCol As OLVColumn
        ' The column name comes from EColumns by position, so the enum order must match
        ' ColumnSourceNames and ColumnLocalizeIndex. Example: i = 1 gives name ModelType, aspect
        ' IsAssembly and text key Cmd1.ListCol7.
        For i As Integer = 0 To ColumnSourceNames.Length - 1
            NewCol = New OLVColumn
            NewCol.Name = System.Enum.GetName(GetType(EColumns), i)
            NewCol.Text = UseNLS.GetNLString("Cmd1.ListCol" & ColumnLocalizeIndex(i), ColNLIndex)
            NewCol.AspectName = ColumnSourceNames(i)
            NewCol.Groupable = False
            NewCol.MinimumWidth = 50
            If i = 1 Then
                ' The model type column shows only an image, so its text is blanked.
                NewCol.AspectToStringConverter = Function(x) ""
                NewCol.ImageGetter = AddressOf ModeImage
                NewCol.MinimumWidth = 20
            End If
            If i = 6 Then
                NewCol.ImageGetter = AddressOf DraftImage
            End If
            LV.AllColumns.Add(NewCol)
        Next
        LV.RebuildColumns()
        AddEvents(LV)

        RestoreTableState(LV, MyOptions)
    End Sub

    Friend Sub FillListViewData(ByVal Mode As ModelInfoFactory.EManagedMode,
                                ByVal ElemList As ElementData,
                                ByVal LV As ObjectListView)
        DisplList = ElemList.GenerateDisplayList
        ' The list is also kept in DisplList, so the rows stay referenced after filling.
        LV.SetObjects(DisplList)
    End Sub

    Friend Sub SaveState(ByVal Mode As ModelInfoFactory.EManagedMode, ByVal LV As ObjectListView, ByVal Options As MyProgramOptions)
        SaveTableState(LV, Options)
        RemoveEvents(LV)
    End Sub

    ''' <summary>
    ''' TryCast turns any non-DisplayModelInfo entry into Nothing, which is still added to the
    ''' result.
    ''' </summary>
    Friend Function GetCheckedModelInfos(ByVal ListV As ObjectListView
                                         ) As List(Of DisplayModelInfo)
        Dim lst As New List(Of DisplayModelInfo)
        Dim dmi As DisplayModelInfo
        For Each entry As Object In ListV.CheckedObjects
            dmi = TryCast(entry, DisplayModelInfo)
            lst.Add(dmi)
        Next
        Return lst
    End Function

    Friend Function GetCheckedDraftModelInfos(ByVal ListV As ObjectListView
                                              ) As List(Of DisplayModelInfo)
        Dim lst As New List(Of DisplayModelInfo)
        Dim DisplInfo As DisplayModelInfo

        For Each entry As Object In ListV.CheckedObjects
            DisplInfo = TryCast(entry, DisplayModelInfo)
            ' Leaves out checked rows without a draft.
            If DisplInfo.HasDraft Then
                lst.Add(DisplInfo)
            End If
        Next
        Return lst
    End Function

#Region "Local Helper Functions"

    ''' <summary>
    ''' Returns an image key for the list view's image lookup, ASM or PAR, by model type.
    ''' </summary>
    Public Function ModeImage(ByVal RowObject As Object) As String
        Dim DModelInfo As DisplayModelInfo = CType(RowObject, DisplayModelInfo)
        If DModelInfo.IsAssembly Then
            ModeImage = "ASM"
        Else
            ModeImage = "PAR"
        End If
    End Function
    Public Function DraftImage(ByVal RowObject As Object) As String
        Dim DModelInfo As DisplayModelInfo = CType(RowObject, DisplayModelInfo)
        ' Both conditions are evaluated, because And does not short-circuit.
        If DModelInfo.HasDraft And (DModelInfo.DraftFile.DatasetName <> "") Then
            DraftImage = "DFT"
        Else
            DraftImage = ""
        End If
    End Function

    ''' <summary>
    ''' Turning on cell format events only for rows with an out-of-date draft limits olv_FormatCell
    ''' to those rows.
    ''' </summary>
    Private Sub olv_FormatRow(ByVal sender As Object, ByVal e As FormatRowEventArgs)
        Dim info As DisplayModelInfo = CType(e.Model, DisplayModelInfo)
        If info.DraftIsOutOfDate Then
            e.UseCellFormatEvents = True
        End If
        Dim ModelIsOther As Boolean = False
        Dim DraftIsOther As Boolean = False

        ' Grey background when a draft entry exists, light blue when its file also exists on disk.
        ' Rows without a draft keep the default colour.
        If info.DraftFile IsNot Nothing Then
            e.Item.BackColor = Color.WhiteSmoke
            If info.DraftFile.FileExists Then
                e.Item.BackColor = Color.AliceBlue
            End If
            ModelIsOther = info.DraftFile.IsCheckedOut
            DraftIsOther = info.DraftFile.IsCheckedOutOther
        End If
        ' Green takes priority over the custom colour when both checkout conditions hold.
        If (info.ModelFile.IsCheckedOut) Or (ModelIsOther) Then
            e.Item.ForeColor = Color.Green
        ElseIf (info.ModelFile.IsCheckedOutOther) Or (DraftIsOther) Then
            e.Item.ForeColor = Color.FromArgb(&HFF8B1B)
        End If
        info = Nothing
    End Sub

    ''' <summary>
    ''' Marks only the two draft columns of an out-of-date row.
    ''' </summary>
    Private Sub olv_FormatCell(ByVal sender As Object, ByVal e As FormatCellEventArgs)
        If (e.Column.Name = System.Enum.GetName(GetType(EColumns), EColumns.DraftName)) Or
           (e.Column.Name = System.Enum.GetName(GetType(EColumns), EColumns.DraftFile)) Then
            e.SubItem.BackColor = Color.LightCoral
            e.SubItem.ForeColor = Color.Black
        End If
    End Sub

    Private Sub AddEvents(ByVal lv As ObjectListView)
        AddHandler lv.FormatRow, AddressOf olv_FormatRow
        AddHandler lv.FormatCell, AddressOf olv_FormatCell
    End Sub

    Private Sub RemoveEvents(ByVal lv As ObjectListView)
        RemoveHandler lv.FormatRow, AddressOf olv_FormatRow
        RemoveHandler lv.FormatCell, AddressOf olv_FormatCell
    End Sub

#End Region

#Region "Table layout management"

    ''' <summary>
    ''' Stored widths fewer than the column count are replaced by the defaults. For example, 5
    ''' stored widths are discarded and the 8 defaults used. A stored width of 0 becomes 10, so no
    ''' column is hidden completely.
    ''' </summary>
    Friend Sub RestoreTableState(ByRef LV As ObjectListView, ByVal Options As MyProgramOptions)
        Dim opt As ToolPrivateOptions = Options.PrivateConfig
        If opt.ListColWidth.Count < ColumnSourceNames.Count Then
            opt.ListColWidth.Clear()
            opt.ListColWidth.AddRange(New Integer() {110, 40, 110, 110, 100, 130, 120, 120})
        End If
        For i As Integer = 0 To opt.ListColWidth.Count - 1
            If opt.ListColWidth.Item(i) = 0 Then
                opt.ListColWidth.Item(i) = 10
            End If
            LV.AllColumns(i).Width = opt.ListColWidth.Item(i)
        Next
        opt = Nothing
    End Sub

    ''' <summary>
    ''' Writes widths back by index. This relies on ListColWidth having at least as many entries as
    ''' there are columns, which RestoreTableState ensures.
    ''' </summary>
    Private Sub SaveTableState(ByVal lv As ObjectListView, ByVal Options As MyProgramOptions)
        Dim opt As ToolPrivateOptions = Options.PrivateConfig
        For i As Integer = 0 To ColumnSourceNames.Count - 1
            opt.ListColWidth.Item(i) = lv.AllColumns(i).Width
        Next
        opt = Nothing
    End Sub

    ''' <summary>
    ''' ObjectListView resolves dotted aspect names through nested properties, such as
    ''' DraftFile.FileName.
    ''' </summary>
    Private ColumnSourceNames() As String = _
                              {"ItemIdAndRev", "IsAssembly", "ModelFile.DatasetName", "ElementTypeDisplayName", _
                               "ModelFile.FileName", "ModelFile.Status", "DraftFile.DatasetName", "DraftFile.FileName"}

    ''' <summary>
    ''' Localisation index for each column, used to build the header text key.
    ''' </summary>
    Private ColumnLocalizeIndex() As Integer = _
                              {0, 7, 5, 1, 2, 6, 3, 4} ' Spaltenname im Listview 

    Friend Enum EColumns
        ItemIdAndRev
        ModelType
        ModelName
        ElementType
        ModelFile
        Status
        DraftName
        DraftFile
    End Enum

#End Region

End Module
