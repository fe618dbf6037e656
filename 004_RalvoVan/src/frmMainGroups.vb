''' <summary>
''' The Dimension Editor's window: one button per function of DimEdFunctions, grouped by NavGroups
''' (each group can be collapsed; the favorites group holds the functions marked with a right
''' click). A button chooses the function; each pick of a dimension through the command's mouse
''' then applies it with DimEdFunctions.SetDim. The choices are kept in the Form1 options.
''' </summary>
Friend Class frmMainGroups
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Buttons sit on a grid with a 2-pixel gap, so a column starts at col * (ButtonWidth + 2) and
    ''' a row of ButtonInRow buttons is ButtonInRow * 76 pixels wide, for example 304 for 4 buttons.
    ''' </summary>
    Private Const ButtonWidth As Integer = 74
    Private Const ButtonHeight As Integer = 26

    ''' <summary>The functions of each group, in NavGroups order (the favorites come from the options).</summary>
    Private Shared ReadOnly GroupFunctions As DimFunctions()() = {
        New DimFunctions() {},
        New DimFunctions() {DimFunctions.DiameterBent, DimFunctions.DiameterNotBent, DimFunctions.RadiusLineNotConnect, DimFunctions.RadiusLineConnect, DimFunctions.RadiusLineConnInside,
                            DimFunctions.InspectionDim, DimFunctions.Equal, DimFunctions.ReferenceEqual, DimFunctions.HoleCallout},
        New DimFunctions() {DimFunctions.LineArrowLeft, DimFunctions.LineArrowRight, DimFunctions.LineArrowBoth, DimFunctions.LineArrowNone, DimFunctions.LineArrowsInside, DimFunctions.LineArrowsOutside,
                            DimFunctions.PointRight, DimFunctions.PointLeft, DimFunctions.PointBoth},
        New DimFunctions() {DimFunctions.ValueCenter, DimFunctions.ValueRight, DimFunctions.ValueLeft, DimFunctions.ValueBackground},
        New DimFunctions() {DimFunctions.PrefixDiameter, DimFunctions.PrefixDiamOff, DimFunctions.PrefixSquare, DimFunctions.PrefixWidthFlats, DimFunctions.PrefixTilde, DimFunctions.PrefixSystem,
                            DimFunctions.PrefixSphereDiameter, DimFunctions.PrefixSphereRadius, DimFunctions.PrefixArcLength, DimFunctions.PrefixDevelopedLength, DimFunctions.ReferenceDim, DimFunctions.BaseSizeDim},
        New DimFunctions() {DimFunctions.PostX2, DimFunctions.PostX4, DimFunctions.PostXn, DimFunctions.BaseDim, DimFunctions.MinDim, DimFunctions.MaxDim, DimFunctions.X45Deg,
                            DimFunctions.MultiplyX2, DimFunctions.MultiplyX4, DimFunctions.MultiplyXn, DimFunctions.MultiplyXnFullCircle},
        New DimFunctions() {DimFunctions.ResetPrefix, DimFunctions.ResetDim, DimFunctions.ResetPostfix, DimFunctions.ResetAll},
        New DimFunctions() {DimFunctions.DimValueNominal, DimFunctions.DimValueTolerance, DimFunctions.DimValueTolClass, DimFunctions.DimValueHoleShaft}}

    Private m_SECommand As SolidEdgeFramework_VALRETIA.Command
    ''' <summary>
    ''' WithEvents means that assigning this field moves the Handles clause of m_Mouse_MouseClick to
    ''' the new mouse object, and assigning Nothing stops picks from reaching the form.
    ''' </summary>
    Private WithEvents m_Mouse As SolidEdgeFramework_VALRETIA.Mouse
    ''' <summary>
    ''' Every choice the user makes is written straight into this options object, and the next start
    ''' reads its values back from it.
    ''' </summary>
    Private ReadOnly m_Options As ToolPrivateProperties
    Private ReadOnly m_Tips As New ToolTip
    ''' <summary>
    ''' Because WrapContents is False and the flow is top-down, the controls stack in one column in
    ''' the order they are added, and AutoScroll lets that column scroll.
    ''' </summary>
    Private ReadOnly m_Main As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoScroll = True}
    ''' <summary>
    ''' This is the favorites group's panel, which FillFavorites empties and fills again each time
    ''' the favorites change.
    ''' </summary>
    Private m_Favorites As Panel
    Private m_Status As New Label With {.Dock = DockStyle.Bottom, .Height = 34, .Name = "lblStatus"}
    ''' <summary>
    ''' Set by the first FormClosing that asks the command to end, so the next close only saves the
    ''' position and is not cancelled again.
    ''' </summary>
    Private m_Ending As Boolean

    ''' <summary>True while the user types or chooses in a box, so that FormToTop does not take the focus away.</summary>
    Public Property DisableFormToTop As Boolean

    ''' <summary>The running command; its mouse hands over the picked dimensions.</summary>
    Public Property SECmd As SolidEdgeFramework_VALRETIA.Command
        Get
            Return m_SECommand
        End Get
        Set(value As SolidEdgeFramework_VALRETIA.Command)
            ' Assigning the command and then the mouse (below) is the only place where picks get
            ' hooked up or unhooked.
            m_SECommand = value
            If value Is Nothing Then
                ReleaseCOM(m_Mouse)
                m_Mouse = Nothing
            Else
                m_Mouse = CType(value, SolidEdgeFramework_VALRETIA.DISECommand).Mouse
                With CType(m_Mouse, SolidEdgeFramework_VALRETIA.DISEMouse)
                    .WindowTypes = 1
                    .LocateMode = 1
                    ' The filter is cleared before the single entry is added, so only that entry
                    ' limits what a pick can locate.
                    .ClearLocateFilter()
                    .AddToLocateFilter(34)
                End With
            End If
        End Set
    End Property

    Public Sub New()
        ' The options are fetched and repaired before any control is built, because AddGroup and
        ' AddButtons index straight into them.
        m_Options = CType(VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)), ToolPrivateProperties)
        Text = Nls("Cmd1.CmdText")
        StartPosition = FormStartPosition.Manual
        FormBorderStyle = FormBorderStyle.SizableToolWindow
        ShowInTaskbar = False
        ' This pads GroupCollapsed with False (expanded) to one entry per group, so
        ' GroupCollapsed(g) cannot go out of range. For example, 5 stored entries against 8 groups
        ' gets 3 more.
        While m_Options.GroupCollapsed.Count < GroupFunctions.Length
            m_Options.GroupCollapsed.Add(False)
        End While
        ' The last used group is forced open so the chosen button is visible. The range check
        ' ignores a stale or negative index.
        If m_Options.LastGroup >= 0 AndAlso m_Options.LastGroup < GroupFunctions.Length Then m_Options.GroupCollapsed(m_Options.LastGroup) = False
        ' A value below 1 would make the i Mod ButtonInRow in AddButtons divide by zero, so it
        ' falls back to 4.
        If m_Options.ButtonInRow < 1 Then m_Options.ButtonInRow = 4

        Dim floating As New CheckBox With {.Name = "chkFloating", .Text = Nls("Form.Floating"), .Checked = m_Options.FormFloating, .AutoSize = True}
        AddHandler floating.CheckedChanged, AddressOf Floating_CheckedChanged
        m_Main.Controls.Add(floating)
        ' Enum.GetValues returns the values in ascending order. Each value names its header and
        ' panel, and also indexes GroupFunctions and GroupCollapsed.
        For Each g As NavGroups In [Enum].GetValues(GetType(NavGroups))
            AddGroup(g)
        Next
        Controls.Add(m_Main)
        Controls.Add(m_Status)
        ' The width holds one row of buttons plus 30 pixels, for example 4 * 76 + 30 = 334. The
        ' height starts at a fixed 560.
        ClientSize = New Size(m_Options.ButtonInRow * (ButtonWidth + 2) + 30, 560)
        ' This runs once every group exists, so each button of the stored function, favorites
        ' included, gets highlighted.
        SelectFunction(CType(m_Options.LastFunction, DimFunctions))
    End Sub

    ''' <summary>
    ''' The return code from GetNLString is discarded, so a missing key gives whatever text the
    ''' lookup returns.
    ''' </summary>
    Private Shared Function Nls(key As String, ParamArray subData As String()) As String
        Dim rc As Integer
        Return VALRETIATool.ToolNls.GetNLString(key, rc, subData)
    End Function

    ''' <summary>
    ''' Pads the function's number to four digits, for example 7 → "0007". This gives button names
    ''' such as "btn0007" and "fav0007" and resource keys such as "Buttons.Button0007".
    ''' </summary>
    Private Shared Function FunctionKey(func As DimFunctions) As String
        Return Format(CInt(func), "0000")
    End Function

#Region "Groups and buttons"
    Private Sub AddGroup(g As NavGroups)
        Dim rowWidth As Integer = m_Options.ButtonInRow * (ButtonWidth + 2)
        ' The header is a checkbox shown as a toggle button. Its Tag carries the group, and its
        ' name matches the panel's "grp" name so Header_CheckedChanged can find the panel.
        Dim header As New CheckBox With {.Name = "hdr" & g.ToString, .Text = Nls("Groups." & g.ToString), .Appearance = Appearance.Button,
                                         .Checked = Not m_Options.GroupCollapsed(g), .Width = rowWidth, .Tag = g}
        Dim panel As New Panel With {.Name = "grp" & g.ToString, .Visible = header.Checked, .Width = rowWidth}
        AddHandler header.CheckedChanged, AddressOf Header_CheckedChanged
        m_Main.Controls.Add(header)
        m_Main.Controls.Add(panel)
        ' The favorites have no fixed function list. FillFavorites sets their panel height, so the
        ' code leaves before the height assignment below.
        If g = NavGroups.NGFavorites Then
            m_Favorites = panel
            FillFavorites()
            Exit Sub
        End If
        ' bottom tracks the next free y. The extra fields of the special and dimension-type groups
        ' are stacked below the buttons.
        Dim bottom As Integer = AddButtons(panel, GroupFunctions(g), "btn")
        If g = NavGroups.NGSpecial Then
            Dim sum As New CheckBox With {.Name = "chkShowSum", .Text = Nls("Form.ShowSum"), .Checked = m_Options.ShowSum, .AutoSize = True, .Location = New Point(0, bottom)}
            AddHandler sum.CheckedChanged, Sub() m_Options.ShowSum = sum.Checked
            panel.Controls.Add(sum)
            bottom = AddTextBox(panel, "txtDimCount", "Form.DimCount", m_Options.DimCountNumber, sum.Bottom + 2)
            bottom = AddTextBox(panel, "txtDimCount360", "Form.DimCount360", m_Options.DimCount360Number, bottom)
        ElseIf g = NavGroups.NGDimType Then
            ' Each combo box gets count items, keyed by itemKey plus the index, for example
            ' "DimType.Tol0" to "DimType.Tol2".
            bottom = AddComboBox(panel, "cboTolFunction", "Form.TolFunction", "DimType.Tol", 3, m_Options.LastTolFunction, bottom)
            bottom = AddComboBox(panel, "cboClassFunction", "Form.ClassFunction", "DimType.Class", 4, m_Options.LastClassFunction, bottom)
            bottom = AddComboBox(panel, "cboHoleShaftFunction", "Form.HoleShaftFunction", "DimType.Fit", 3, m_Options.LastHoleShaftFunction, bottom)
        End If
        ' The panel height is the last bottom plus a 4-pixel margin.
        panel.Height = bottom + 4
    End Sub

    ''' <summary>Places a button per function, ButtonsInRow in a row; returns the y below them.</summary>
    Private Function AddButtons(panel As Panel, funcs As IEnumerable(Of DimFunctions), namePrefix As String) As Integer
        Dim i As Integer = 0
        For Each func As DimFunctions In funcs
            ' With 4 in a row, the sixth button (i = 5) goes to column 1, row 1, at (76, 28).
            Dim b As New Button With {.Name = namePrefix & FunctionKey(func), .Tag = func, .Text = Nls("Buttons.Button" & FunctionKey(func)),
                                      .Size = New Size(ButtonWidth, ButtonHeight), .UseVisualStyleBackColor = True,
                                      .Location = New Point((i Mod m_Options.ButtonInRow) * (ButtonWidth + 2), (i \ m_Options.ButtonInRow) * (ButtonHeight + 2))}
            AddHandler b.Click, AddressOf FunctionButton_Click
            AddHandler b.MouseUp, AddressOf FunctionButton_MouseUp
            panel.Controls.Add(b)
            i += 1
        Next
        ' This resets the tips of every button built so far, not just this group's, so it repeats
        ' for each group.
        UpdateToolTips()
        ' The row count is rounded up, for example 9 buttons at 4 per row → (9 + 3) \ 4 = 3 rows →
        ' 84 pixels. An empty list returns 0.
        Return ((i + m_Options.ButtonInRow - 1) \ m_Options.ButtonInRow) * (ButtonHeight + 2)
    End Function

    Private Sub FillFavorites()
        ' The controls are copied to a list first, because disposing a control removes it from the
        ' collection being looped over.
        For Each c As Control In m_Favorites.Controls.Cast(Of Control)().ToList()
            c.Dispose()
        Next
        ' Favorites are stored as integers and cast back here. Reselecting the function highlights
        ' a new favorite button of the chosen function.
        m_Favorites.Height = AddButtons(m_Favorites, m_Options.Favorites.Cast(Of DimFunctions)(), "fav") + 4
        SelectFunction(CType(m_Options.LastFunction, DimFunctions))
    End Sub

    Private Function AddTextBox(panel As Panel, name As String, labelKey As String, value As String, top As Integer) As Integer
        ' The label sits 3 pixels lower so its text lines up with the text in the box beside it,
        ' which is placed at the second column.
        Dim lbl As New Label With {.Text = Nls(labelKey), .Location = New Point(0, top + 3), .AutoSize = True}
        Dim box As New TextBox With {.Name = name, .Text = value, .Location = New Point(ButtonWidth + 2, top), .Width = 50}
        AddHandler box.TextChanged, AddressOf CountBox_TextChanged
        ' While the box has the focus, DisableFormToTop stays True so typing is not interrupted.
        AddHandler box.Enter, Sub() DisableFormToTop = True
        AddHandler box.Leave, Sub() DisableFormToTop = False
        panel.Controls.Add(lbl)
        panel.Controls.Add(box)
        Return box.Bottom + 2
    End Function

    Private Function AddComboBox(panel As Panel, name As String, labelKey As String, itemKey As String, count As Integer, selected As Integer, top As Integer) As Integer
        Dim lbl As New Label With {.Text = Nls(labelKey), .Location = New Point(0, top + 3), .AutoSize = True}
        Dim box As New ComboBox With {.Name = name, .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(ButtonWidth + 2, top), .Width = 2 * ButtonWidth}
        For i As Integer = 0 To count - 1
            box.Items.Add(Nls(itemKey & i))
        Next
        ' A stored index outside 0 to count - 1 falls back to the first item. The index is set
        ' before the handler is attached, so this first selection does not write to the options.
        box.SelectedIndex = If(selected >= 0 AndAlso selected < count, selected, 0)
        AddHandler box.SelectedIndexChanged, AddressOf SubFunction_SelectedIndexChanged
        AddHandler box.DropDown, Sub() DisableFormToTop = True
        AddHandler box.DropDownClosed, Sub() DisableFormToTop = False
        panel.Controls.Add(lbl)
        panel.Controls.Add(box)
        Return box.Bottom + 2
    End Function

    ''' <summary>Tooltips of all buttons; the repeat counts show the count (GetSpecialToolTip).</summary>
    Private Sub UpdateToolTips()
        For Each b As Button In AllButtons()
            Dim func As DimFunctions = CType(b.Tag, DimFunctions)
            Dim tip As String = GetSpecialToolTip(func, VALRETIATool.ToolNls)
            ' An empty special tip means the function has none, so the tip falls back to the
            ' resource text keyed by the function's number.
            If tip = "" Then tip = Nls("ToolTips.Button" & FunctionKey(func))
            m_Tips.SetToolTip(b, tip)
        Next
    End Sub

    Private Function AllButtons() As IEnumerable(Of Button)
        ' Only buttons placed directly in a group panel are found. A favorite function therefore
        ' has two buttons, and both get marked.
        Return m_Main.Controls.OfType(Of Panel)().SelectMany(Function(p) p.Controls.OfType(Of Button)())
    End Function

    ''' <summary>Marks the chosen function's buttons; any other function means none is chosen.</summary>
    Private Sub SelectFunction(func As DimFunctions)
        For Each b As Button In AllButtons()
            If CType(b.Tag, DimFunctions) = func Then
                b.BackColor = SystemColors.Highlight
                b.ForeColor = SystemColors.HighlightText
            Else
                b.BackColor = SystemColors.Control
                b.ForeColor = SystemColors.ControlText
                ' Restores the themed look that the highlight colours replaced.
                b.UseVisualStyleBackColor = True
            End If
        Next
    End Sub
#End Region

#Region "User input"
    Private Sub FunctionButton_Click(sender As Object, e As EventArgs)
        Dim func As DimFunctions = CType(CType(sender, Button).Tag, DimFunctions)
        m_Options.LastFunction = func
        ' Index 0 is the favorites entry, which is empty, so a click on a favorite button still
        ' records the function's real group.
        For g As Integer = 1 To GroupFunctions.Length - 1
            If GroupFunctions(g).Contains(func) Then m_Options.LastGroup = g
        Next
        SelectFunction(func)
        ' The button's text is passed as the substitution text of the prompt.
        ShowStatus(Nls("MessageText.SelectDim", CType(sender, Button).Text))
    End Sub

    ''' <summary>A right click on a button adds its function to the favorites, or removes it.</summary>
    Private Sub FunctionButton_MouseUp(sender As Object, e As MouseEventArgs)
        If e.Button <> MouseButtons.Right Then Exit Sub
        ' The Tag is compared as an Integer, because the favorites list stores numbers.
        Dim func As Integer = CInt(CType(sender, Button).Tag)
        If m_Options.Favorites.Contains(func) Then
            m_Options.Favorites.Remove(func)
        Else
            m_Options.Favorites.Add(func)
        End If
        ' BeginInvoke delays the rebuild until this handler has returned. FillFavorites disposes
        ' the favorites' buttons, and the sender may be one of them.
        BeginInvoke(New MethodInvoker(AddressOf FillFavorites))
    End Sub

    Private Sub Header_CheckedChanged(sender As Object, e As EventArgs)
        Dim header As CheckBox = CType(sender, CheckBox)
        Dim g As NavGroups = CType(header.Tag, NavGroups)
        m_Options.GroupCollapsed(g) = Not header.Checked
        ' The panel is looked up by the "grp" name that AddGroup gave it.
        m_Main.Controls("grp" & g.ToString).Visible = header.Checked
    End Sub

    Private Sub CountBox_TextChanged(sender As Object, e As EventArgs)
        Dim box As TextBox = CType(sender, TextBox)
        ' Only the two count boxes use this handler, so any box other than txtDimCount is the 360
        ' box. The raw text is stored and parsed only in ApplyFunction.
        If box.Name = "txtDimCount" Then m_Options.DimCountNumber = box.Text Else m_Options.DimCount360Number = box.Text
        UpdateToolTips()
    End Sub

    Private Sub SubFunction_SelectedIndexChanged(sender As Object, e As EventArgs)
        Dim box As ComboBox = CType(sender, ComboBox)
        Select Case box.Name
            ' These indexes become the sub-function that ApplyFunction passes for the three
            ' dimension-value functions.
            Case "cboTolFunction" : m_Options.LastTolFunction = box.SelectedIndex
            Case "cboClassFunction" : m_Options.LastClassFunction = box.SelectedIndex
            Case "cboHoleShaftFunction" : m_Options.LastHoleShaftFunction = box.SelectedIndex
        End Select
    End Sub

    Private Sub Floating_CheckedChanged(sender As Object, e As EventArgs)
        m_Options.FormFloating = CType(sender, CheckBox).Checked
        ' The window is hidden while its mode changes and then shown again, and the stored
        ' position comes from the options.
        Hide()
        WindowsFormHelper.SetFormMode(Me, VALRETIATool.SEApplication, True, m_Options.FormFloating, m_Options.FormLeft, m_Options.FormTop)
        Show()
    End Sub
#End Region

#Region "Picks"
    Private Sub m_Mouse_MouseClick(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal pWindowDispatch As Object, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object) Handles m_Mouse.MouseClick
        ' Only a left click on a dimension does something; a pick on an empty spot hands over Nothing.
        If sButton <> 1 Then Exit Sub
        Dim seDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension = TryCast(pGraphicDispatch, SolidEdgeFrameworkSupport_VALRETIA.Dimension)
        If seDim IsNot Nothing Then ApplyFunction(seDim)
    End Sub

    ''' <summary>Applies the chosen function to the dimension; False when none is chosen or it does not apply.</summary>
    Friend Function ApplyFunction(seDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension) As Boolean
        ' A stored value that belongs to no group, such as a negative one, means no function is
        ' chosen.
        Dim func As DimFunctions = CType(m_Options.LastFunction, DimFunctions)
        Dim name As String = Nls("Buttons.Button" & FunctionKey(func))
        If Not GroupFunctions.Any(Function(f) f.Contains(func)) Then
            ShowStatus(Nls("MessageText.SelectFunction"))
            Return False
        End If
        ' Every function other than the three dimension-value functions gets sub-function 0.
        Dim subFunction As Integer = 0
        Select Case func
            Case DimFunctions.DimValueTolerance : subFunction = m_Options.LastTolFunction
            Case DimFunctions.DimValueTolClass : subFunction = m_Options.LastClassFunction
            Case DimFunctions.DimValueHoleShaft : subFunction = m_Options.LastHoleShaftFunction
        End Select
        ' The repeat-count texts are built for the count each function takes.
        DimEdFunctions.DoSum = m_Options.ShowSum
        Dim count As Integer = 0
        Select Case func
            Case DimFunctions.MultiplyX2 : count = 2
            Case DimFunctions.MultiplyX4 : count = 4
            ' If TryParse fails it leaves count at 0. For example, "3" gives 3 while "abc" gives
            ' 0, which then leads to the WrongCount message.
            Case DimFunctions.MultiplyXn, DimFunctions.PostXn : Integer.TryParse(m_Options.DimCountNumber, count)
            Case DimFunctions.MultiplyXnFullCircle : Integer.TryParse(m_Options.DimCount360Number, count)
            ' -1 marks functions that take no count, so no count texts are built for them.
            Case Else : count = -1
        End Select
        If count < 1 AndAlso {DimFunctions.MultiplyXn, DimFunctions.PostXn, DimFunctions.MultiplyXnFullCircle}.Contains(func) Then
            ShowStatus(Nls("MessageText.WrongCount"))
            Return False
        ElseIf count > 0 Then
            ' The second argument is True only for the full-circle count.
            GenerateCountStrings(count, func = DimFunctions.MultiplyXnFullCircle)
        End If

        Dim done As Boolean = SetDim(func, subFunction, seDim)
        ' The message names both the function and the dimension, whether or not the function
        ' applied.
        ShowStatus(Nls(If(done, "MessageText.Applied", "MessageText.NotApplicable"), name, seDim.Name))
        Return done
    End Function

    Private Sub ShowStatus(text As String)
        m_Status.Text = text
        ' The host's status bar is updated only while the application object exists; the form's
        ' own label is always updated.
        If VALRETIATool.SEApplication IsNot Nothing Then VALRETIATool.SEApplication.StatusBar = text
    End Sub
#End Region

#Region "Window"
    Private Sub frmMainGroups_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        WindowsFormHelper.SetFormMode(Me, VALRETIATool.SEApplication, False, m_Options.FormFloating, m_Options.FormLeft, m_Options.FormTop)
        ' A negative LastFunction means nothing was chosen yet, so no prompt is shown.
        If m_Options.LastFunction >= 0 Then ShowStatus(Nls("MessageText.SelectDim", Nls("Buttons.Button" & FunctionKey(CType(m_Options.LastFunction, DimFunctions)))))
    End Sub

    ''' <summary>
    ''' Keeps the position. A close by the user ends the command, whose Terminate then closes and
    ''' disposes the form.
    ''' </summary>
    Private Sub frmMainGroups_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The position is saved on every close, before any of the checks below.
        WindowsFormHelper.GetCurrentLocation(Me, VALRETIATool.SEApplication, m_Options.FormFloating, m_Options.FormLeft, m_Options.FormTop)
        If m_Ending OrElse m_SECommand Is Nothing Then Exit Sub
        m_Ending = True
        ' While the command is still running, this close is cancelled and the command is told it
        ' is done. A close after that finds m_Ending set and goes through.
        If Not CType(m_SECommand, SolidEdgeFramework_VALRETIA.DISECommand).Done Then
            e.Cancel = True
            CType(m_SECommand, SolidEdgeFramework_VALRETIA.DISECommand).Done = True
        End If
    End Sub
#End Region

End Class
