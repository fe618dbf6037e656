' Shows a dialog with two ObjectListView tables: a small name/value table fed from GlobalInfo, and
' a main table that lists either add-in tools or tool commands. The caller assigns ProgramOptions
' and HelpLink, fills GlobalInfo, then calls SetupToolList or SetupCommandList before showing the
' form. Those calls set an info type (1 for tools, 2 for commands) that the later Load and
' FormClosing handlers read. The info type picks which pair of slots in
' ProgramOptions.PrivateConfig holds the window bounds and the hex-encoded column state, so each
' view keeps its own layout between sessions.
Imports System.Windows.Forms
Imports VALRETIA.Framework.Text
Imports SolidEdge.Framework.SeConstants
Imports BrightIdeasSoftware


''' <summary>Allows you to display informations about the current tool and comands</summary>
Public Class ToolInfo
    ''' <summary>
    ''' Rows for GlobalListView. The list is bound by reference, so entries the caller adds through
    ''' GlobalInfo appear the next time a setup method calls SetObjects.
    ''' </summary>
    Private _GlobalInfo = New List(Of ToolGlobalInfoHelper)

    ''' <summary>
    ''' Holds 1 after SetupToolList, 2 after SetupCommandList, and 0 if neither ran. With 0 the load
    ''' and close handlers match no branch, so no bounds are applied or stored, though the settings
    ''' save still runs.
    ''' </summary>
    Private _InfoType As Integer
    ''' <summary>
    ''' Must be set before either setup method runs or the form is shown, because RestoreTableState,
    ''' InitForm and SaveFormOptionValues all read PrivateConfig through it.
    ''' </summary>
    Private _ProgramOptions As MyProgramOptions
    Friend Property ProgramOptions() As MyProgramOptions
        Get
            Return _ProgramOptions
        End Get
        Set(ByVal value As MyProgramOptions)
            _ProgramOptions = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only, so callers fill the existing list instead of replacing it.
    ''' </summary>
    Friend ReadOnly Property GlobalInfo() As List(Of ToolGlobalInfoHelper)
        Get
            Return _GlobalInfo
        End Get
    End Property

    ''' <summary>
    ''' Target of the help link label. When it is null or empty the label is hidden; otherwise
    ''' clicking the label passes this string to Process.Start.
    ''' </summary>
    Private _HelpLink As String
    Friend Property HelpLink() As String
        Get
            Return _HelpLink
        End Get
        Set(ByVal value As String)
            _HelpLink = value
        End Set
    End Property

    Private _StartLink As String
    Friend Property StartLink() As String
        Get
            Return _StartLink
        End Get
        Set(ByVal value As String)
            _StartLink = value
        End Set
    End Property

    ''' <summary>
    ''' Fills both tables for the tool view. The column state restore comes last because
    ''' ObjectListView can only map saved state onto the columns that SetupToolColumns has just
    ''' created.
    ''' </summary>
    Friend Sub SetupToolList(ByVal tools As List(Of SEAddinToolInfo), ByVal MyNLS As NLS)
        _InfoType = 1
        ' The tool view gets a shorter top row (100) than the command view (200), which leaves
        ' more room for the main table.
        TableLayoutPanel1.RowStyles(0).Height = 100

        LabelHelp.Visible = (Not String.IsNullOrEmpty(HelpLink))
        Dim x As Integer
        LabelHelp.Text = MyNLS.GetNLString("ToolsInfo.GlobalNameHelp", x)
        ' LinkHelp_LinkClicked reads this data back from the clicked link.
        LabelHelp.Links(0).LinkData = HelpLink

        GlobalListView.Clear()
        GlobalListView.SetObjects(Nothing)
        ' SetupGlobalList turns hyperlinks off and rebuilds both columns; for type 1 it also marks
        ' the Value column as a hyperlink column.
        SetupGlobalList(MyNLS, _InfoType)

        GlobalListView.SetObjects(_GlobalInfo)
        ' Must follow SetupGlobalList, which reset UseHyperlinks to False. Only the tool view
        ' turns it back on, so Value cells render as links here and as plain text in the command
        ' view.
        GlobalListView.UseHyperlinks = True

        DataListView.Clear()
        DataListView.SetObjects(Nothing)
        SetupToolColumns(MyNLS)

        DataListView.ShowGroups = False
        DataListView.UseExplorerTheme = False

        ' The aspect names set in SetupToolColumns are read by property name from each
        ' SEAddinToolInfo object in this list.
        DataListView.SetObjects(tools)
        DataListView.FullRowSelect = True
        RestoreTableState(_InfoType)
    End Sub

    ''' <summary>
    ''' Follows the same sequence as SetupToolList, but with command columns, a taller top row and
    ''' no hyperlinks in the name/value table.
    ''' </summary>
    Friend Sub SetupCommandList(ByVal commands As List(Of ToolCommandInfoHelper), ByVal MyNLS As NLS)
        _InfoType = 2
        RestoreTableState(_InfoType)
        TableLayoutPanel1.RowStyles(0).Height = 200

        LabelHelp.Visible = (Not String.IsNullOrEmpty(HelpLink))

        Dim x As Integer
        LabelHelp.Text = MyNLS.GetNLString("ToolsInfo.GlobalNameHelp", x)
        LabelHelp.Links(0).LinkData = HelpLink

        GlobalListView.Clear()
        GlobalListView.SetObjects(Nothing)
        SetupGlobalList(MyNLS, _InfoType)

        GlobalListView.SetObjects(_GlobalInfo)

        DataListView.Clear()
        DataListView.SetObjects(Nothing)
        SetupCommandColumns(MyNLS)
        DataListView.ShowGroups = False
        DataListView.UseExplorerTheme = False
        ' The False argument tells ObjectListView not to carry selection and check state over from
        ' the previous object list.
        DataListView.SetObjects(commands, False)
        DataListView.FullRowSelect = True
        ' This restore runs after SetupCommandColumns has built the columns, so the saved widths
        ' and order apply to the command columns.
        RestoreTableState(_InfoType)
    End Sub

    ''' <summary>
    ''' Hiding keeps the form and its data for reuse and does not raise FormClosing, so bounds and
    ''' table state are saved only when the form is actually closed.
    ''' </summary>
    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Load runs when the form is first shown, so a setup method must have set _InfoType by then;
    ''' otherwise no saved bounds are applied.
    ''' </summary>
    Private Sub ToolInfo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitForm(_InfoType)
    End Sub

    Private Sub ToolInfo_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        SaveFormOptionValues(_InfoType)
    End Sub

#Region "Columns"
    ''' <summary>
    ''' Rebuilds the two-column name/value table. Its columns bind by aspect name to
    ''' ToolGlobalInfoHelper.Name and Value, and sorting is disabled so rows stay in the order they
    ''' were added.
    ''' </summary>
    Private Sub SetupGlobalList(ByVal MyNLS As NLS, ByVal FormType As Integer)
        GlobalListView.ShowGroups = False
        GlobalListView.ShowSortIndicators = False
        GlobalListView.FullRowSelect = True
        GlobalListView.UseHyperlinks = False
        GlobalListView.AllColumns.Clear()

        Dim x As Integer
        Dim olvcolQuantity As New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.GlobalInfoName", x), "Name")
        olvcolQuantity.CheckBoxes = False
        olvcolQuantity.MinimumWidth = 10
        olvcolQuantity.Width = 90
        olvcolQuantity.Sortable = False
        olvcolQuantity.TextAlign = HorizontalAlignment.Right
        GlobalListView.AllColumns.Add(olvcolQuantity)

        olvcolQuantity = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.GlobalInfoValue", x), "Value")
        olvcolQuantity.CheckBoxes = False
        olvcolQuantity.MinimumWidth = 10
        olvcolQuantity.Width = 60
        olvcolQuantity.Sortable = False
        olvcolQuantity.TextAlign = HorizontalAlignment.Left
        GlobalListView.AllColumns.Add(olvcolQuantity)
        ' Only the tool view (type 1) shows values as links. Index 1 is the Value column added
        ' just above.
        If FormType = 1 Then
            GlobalListView.AllColumns(1).Hyperlink = True
        Else
            GlobalListView.AllColumns(1).Hyperlink = False
        End If

        ' Makes the columns just added to AllColumns visible; without this call the table keeps
        ' showing the previous set.
        GlobalListView.RebuildColumns()

    End Sub

    ''' <summary>
    ''' Builds the eleven tool columns in display order. Each cell value is read from the row object
    ''' by the aspect name given here.
    ''' </summary>
    Private Sub SetupToolColumns(ByVal MyNLS As NLS)
        Dim x As Integer

        DataListView.AllColumns.Clear()

        ' Needed so the CheckBoxes flag on the Enabled and ToolHasGlobalPrefs columns draws check
        ' boxes inside sub-items, not only in the first column.
        DataListView.UseSubItemCheckBoxes = True
        ' Rebuilding right after the clear removes the previous view's columns before the new set
        ' is added.
        DataListView.RebuildColumns()

        Dim olvcolQuantity As New BrightIdeasSoftware.OLVColumn("#", "ToolKeyIndex")
        olvcolQuantity.CheckBoxes = False
        olvcolQuantity.MinimumWidth = 10
        olvcolQuantity.Width = 30
        olvcolQuantity.TextAlign = HorizontalAlignment.Right
        DataListView.AllColumns.Add(olvcolQuantity)

        olvcolQuantity = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolName", x), "ToolName")
        olvcolQuantity.CheckBoxes = False
        olvcolQuantity.MinimumWidth = 50
        olvcolQuantity.Width = 110
        DataListView.AllColumns.Add(olvcolQuantity)

        olvcolQuantity = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolID", x), "ToolIndex")
        olvcolQuantity.CheckBoxes = False
        olvcolQuantity.MinimumWidth = 20
        olvcolQuantity.TextAlign = HorizontalAlignment.Right
        DataListView.AllColumns.Add(olvcolQuantity)

        olvcolQuantity = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolInternalName", x), "ToolShortName")
        olvcolQuantity.CheckBoxes = False
        olvcolQuantity.MinimumWidth = 80
        DataListView.AllColumns.Add(olvcolQuantity)

        olvcolQuantity = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolFile", x), "AsmName")
        olvcolQuantity.CheckBoxes = False
        olvcolQuantity.MinimumWidth = 50
        DataListView.AllColumns.Add(olvcolQuantity)

        olvcolQuantity = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolSEVersion", x), "ToolSEVersion")
        olvcolQuantity.CheckBoxes = False
        olvcolQuantity.MinimumWidth = 50
        DataListView.AllColumns.Add(olvcolQuantity)

        olvcolQuantity = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolEnabled", x), "Enabled")
        olvcolQuantity.CheckBoxes = True
        olvcolQuantity.MinimumWidth = 20
        olvcolQuantity.Width = 40
        DataListView.AllColumns.Add(olvcolQuantity)

        olvcolQuantity = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolHasGlobalPrefs", x), "ToolHasGlobalPrefs")
        olvcolQuantity.CheckBoxes = True
        olvcolQuantity.MinimumWidth = 20
        DataListView.AllColumns.Add(olvcolQuantity)

        olvcolQuantity = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolInterface", x), "ToolInterfaceVersion")
        olvcolQuantity.CheckBoxes = False
        olvcolQuantity.MinimumWidth = 10
        olvcolQuantity.Width = 15
        DataListView.AllColumns.Add(olvcolQuantity)

        olvcolQuantity = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolLicense", x), "LicenseStatus")
        olvcolQuantity.CheckBoxes = False
        olvcolQuantity.MinimumWidth = 80
        DataListView.AllColumns.Add(olvcolQuantity)

        olvcolQuantity = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolVersion", x), "AsmVersionNumber")
        olvcolQuantity.CheckBoxes = False
        olvcolQuantity.MinimumWidth = 60
        DataListView.AllColumns.Add(olvcolQuantity)
        DataListView.RebuildColumns()
    End Sub

    ''' <summary>
    ''' Builds the seven command columns. Unlike SetupToolColumns it does not rebuild after
    ''' clearing, so the old columns stay on screen until the final RebuildColumns.
    ''' </summary>
    Private Sub SetupCommandColumns(ByVal MyNLS As NLS)
        DataListView.AllColumns.Clear()
        Dim x As Integer
        DataListView.UseSubItemCheckBoxes = True

        Dim olvcolQuantity As New BrightIdeasSoftware.OLVColumn("#", "ID")
        olvcolQuantity.CheckBoxes = False
        olvcolQuantity.MinimumWidth = 10
        olvcolQuantity.Width = 20
        DataListView.AllColumns.Add(olvcolQuantity)

        olvcolQuantity = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolCommandName", x), "Command")
        olvcolQuantity.CheckBoxes = False
        olvcolQuantity.MinimumWidth = 50
        DataListView.AllColumns.Add(olvcolQuantity)

        olvcolQuantity = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolCommandDesc", x), "Description")
        olvcolQuantity.CheckBoxes = False
        olvcolQuantity.MinimumWidth = 100
        olvcolQuantity.Width = 110
        DataListView.AllColumns.Add(olvcolQuantity)

        olvcolQuantity = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolCommandStatusBar", x), "Message")
        olvcolQuantity.CheckBoxes = False
        olvcolQuantity.MinimumWidth = 200
        DataListView.AllColumns.Add(olvcolQuantity)

        olvcolQuantity = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolCommandGroup", x), "Group")
        olvcolQuantity.CheckBoxes = False
        olvcolQuantity.MinimumWidth = 80
        DataListView.AllColumns.Add(olvcolQuantity)

        olvcolQuantity = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolCommandIcon", x), "Icon")
        olvcolQuantity.CheckBoxes = False
        olvcolQuantity.MinimumWidth = 40
        DataListView.AllColumns.Add(olvcolQuantity)

        olvcolQuantity = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolCommandStyle", x), "Style")
        olvcolQuantity.Name = "ButtonStyle"
        olvcolQuantity.CheckBoxes = False
        olvcolQuantity.MinimumWidth = 15
        olvcolQuantity.Width = 50
        ' Converts the numeric Style value into a readable name for display; the row object itself
        ' is not changed.
        olvcolQuantity.AspectToStringConverter = Function(style)
                                                     Dim text As String

                                                     ' CInt accepts numbers or numeric strings. For
                                                     ' example, a style of 4 shows "IconAndCaption",
                                                     ' while a null value converts to 0 and falls through
                                                     ' to Case Else.
                                                     Select Case CInt(style)
                                                         Case 1
                                                             text = "Automatic"

                                                         Case 2
                                                             text = "Caption"

                                                         Case 3
                                                             text = "Icon"

                                                         Case 4
                                                             text = "IconAndCaption"

                                                         Case 5
                                                             text = "IconAndTextBelow"

                                                         Case 6
                                                             text = "Check"

                                                         Case 7
                                                             text = "CheckAndIcon"

                                                         Case 8
                                                             text = "RadioButton"

                                                         ' Any value outside 1 to 8 shows this marker rather
                                                         ' than a number.
                                                         Case Else
                                                             text = "Invalid!"
                                                     End Select
                                                     Return text
                                                 End Function
        DataListView.AllColumns.Add(olvcolQuantity)
        DataListView.RebuildColumns()

    End Sub
#End Region

    ''' <summary>
    ''' Stores the current window bounds and the column state of both tables in the slot chosen by
    ''' FormType, then persists the user settings.
    ''' </summary>
    Private Sub SaveFormOptionValues(ByVal FormType As Integer)
        With ProgramOptions.PrivateConfig
            If FormType = 1 Then
                .InfoForm1Top = Me.Top
                .InfoForm1Left = Me.Left
                .InfoForm1Width = Me.Width
                .InfoForm1Height = Me.Height
                ' SaveState returns a byte array, and ToHexString turns it into text for the
                ' config. RestoreTableState reverses this with HexStringToByteArray.
                .InfoForm1Table1 = GlobalListView.SaveState.ToHexString
                .InfoForm1Table2 = DataListView.SaveState.ToHexString
                WindowsForms.CorrectWindowPositions(Me, .InfoForm1Top, .InfoForm1Left, .InfoForm1Width, .InfoForm1Height)
            ElseIf FormType = 2 Then
                .InfoForm2Top = Me.Top
                .InfoForm2Left = Me.Left
                .InfoForm2Width = Me.Width
                .InfoForm2Height = Me.Height
                .InfoForm2Table1 = GlobalListView.SaveState.ToHexString
                .InfoForm2Table2 = DataListView.SaveState.ToHexString
                WindowsForms.CorrectWindowPositions(Me, .InfoForm2Top, .InfoForm2Left, .InfoForm2Width, .InfoForm2Height)
            End If
        End With
        ' Runs for every FormType, including values with no matching branch; in that case only
        ' previously stored values are written.
        ProgramOptions.SaveMyUserChanges()
    End Sub

    ''' <summary>
    ''' Applies saved window bounds for the given view, passing them through CorrectWindowPositions
    ''' before copying them to the form. Any other FormType leaves the form at its current bounds.
    ''' </summary>
    Private Sub InitForm(ByVal FormType As Integer)
        With ProgramOptions.PrivateConfig
            If FormType = 1 Then
                WindowsForms.CorrectWindowPositions(Me, .InfoForm1Top, .InfoForm1Left, .InfoForm1Width, .InfoForm1Height)
                Me.Top = .InfoForm1Top
                Me.Left = .InfoForm1Left
                Me.Width = .InfoForm1Width
                Me.Height = .InfoForm1Height
            ElseIf FormType = 2 Then
                WindowsForms.CorrectWindowPositions(Me, .InfoForm2Top, .InfoForm2Left, .InfoForm2Width, .InfoForm2Height)
                Me.Top = .InfoForm2Top
                Me.Left = .InfoForm2Left
                Me.Width = .InfoForm2Width
                Me.Height = .InfoForm2Height
            End If
        End With
    End Sub

    ''' <summary>
    ''' Reapplies the saved column layout to both tables. An empty stored string, as on a first run,
    ''' is skipped, so the tables keep the defaults from the column setup methods.
    ''' </summary>
    Private Sub RestoreTableState(ByVal FormType As Integer)
        With ProgramOptions.PrivateConfig
            If FormType = 1 Then
                ' Each table is restored on its own, so one saved state can be present while the
                ' other is empty.
                If .InfoForm1Table1 <> "" Then GlobalListView.RestoreState(.InfoForm1Table1.HexStringToByteArray)
                If .InfoForm1Table2 <> "" Then DataListView.RestoreState(.InfoForm1Table2.HexStringToByteArray)
            ElseIf FormType = 2 Then
                If .InfoForm2Table1 <> "" Then GlobalListView.RestoreState(.InfoForm2Table1.HexStringToByteArray)
                If .InfoForm2Table2 <> "" Then DataListView.RestoreState(.InfoForm2Table2.HexStringToByteArray)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Opens the link data that came from HelpLink through Process.Start, which hands the string to
    ''' the shell; a URL therefore opens in the default browser.
    ''' </summary>
    Private Sub LinkHelp_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LabelHelp.LinkClicked
        Dim MyLink As String = CStr(e.Link.LinkData)
        ' Starts a process only when link data is present.
        If (MyLink IsNot Nothing) Then
            System.Diagnostics.Process.Start(MyLink)
        End If
    End Sub

End Class

''' <summary>
''' One row of GlobalListView: a caption and its text value, which the table reads through the Name
''' and Value property names.
''' </summary>
Public Class ToolGlobalInfoHelper

    Public Sub New(ByVal name As String, ByVal value As String)
        Me._Name = name
        Me._Value = value
    End Sub

    Private _Name As String
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Private _Value As String
    Public Property Value() As String
        Get
            Return _Value
        End Get
        Set(ByVal value As String)
            _Value = value
        End Set
    End Property
End Class
