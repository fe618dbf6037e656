' Shows a general-tolerance table, with size ranges down the side and four tolerance classes
' across, and lets the user pick a class with radio buttons. When a dimension is clicked in the
' host application's graphic window, it is passed to SetDim together with that table. The SECmd
' setter hooks the command's mouse events. Load builds and lays out the table and restores the
' last class and window mode from Config.Data. FormClosing writes the window position and settings
' back, then ends the command.
Option Explicit On

Imports System.Windows.Forms
Imports Microsoft.Win32

Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA

Friend Class frmMain
  Inherits System.Windows.Forms.Form
  ''' <summary>
  ''' Localized text source. It must be assigned before the form loads, because Load and
  ''' WindowFloat_Click call it without a guard.
  ''' </summary>
  Friend MainNLS As VALRETIA.Framework.Text.NLS

  ''' <summary>
  ''' Holds the normal colors of column 1, copied in Load before any highlighting, so that
  ''' unselected class columns can be restored to them.
  ''' </summary>
  Private GridCellStyle As New DataGridViewCellStyle
  'Member:
  Private m_SEAppl As SolidEdgeFramework_VALRETIA.Application
  ''' <summary>
  ''' Setting this through SECmd also wires up m_Mouse. Because m_Mouse is declared WithEvents,
  ''' Mouse_MouseDown starts receiving clicks once it is assigned.
  ''' </summary>
  Private m_SECommand As SolidEdgeFramework_VALRETIA.Command
  'Beim Dispatcher registrierter Objekte
  Private WithEvents m_Mouse As SolidEdgeFramework_VALRETIA.Mouse

  Private SelectedButton As Integer
  Dim TopDelta As Integer = 0
  Dim LeftDelta As Integer = 0

  Public Property SEAppl() As SolidEdgeFramework_VALRETIA.Application
    Get
      'Übergabe der Referenz
      SEAppl = m_SEAppl
    End Get
    Set(value As SolidEdgeFramework_VALRETIA.Application)
      m_SEAppl = value
    End Set
  End Property

  Public Property SECmd() As SolidEdgeFramework_VALRETIA.Command
    Get
      'Übergabe der Referenz
      SECmd = m_SECommand
    End Get
    Set
      ' Clearing the command leaves m_Mouse as it is. The mouse is only released in FormClosing.
      If Value Is Nothing Then
        m_SECommand = Nothing
      Else
        m_SECommand = Value
        'Mouse access
        m_Mouse = CType(m_SECommand, SolidEdgeFramework_VALRETIA.DISECommand).Mouse
        CType(m_Mouse, SolidEdgeFramework_VALRETIA.DISEMouse).WindowTypes = 1
        CType(m_Mouse, SolidEdgeFramework_VALRETIA.DISEMouse).LocateMode = 1
        ' The filter is cleared first so that the single AddToLocateFilter entry is the only one
        ' in force.
        CType(m_Mouse, SolidEdgeFramework_VALRETIA.DISEMouse).ClearLocateFilter()
        CType(m_Mouse, SolidEdgeFramework_VALRETIA.DISEMouse).AddToLocateFilter(34)
      End If
    End Set
  End Property

  Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
    ' Eight rows, indices 0 to 7, one for each size range.
    Dim MyJunctions() As Tolerance = New Tolerance(7) {}
    Dim NLSkeyLen As Integer
    Me.Text = MainNLS.GetNLString("Cmd1.CmdText", NLSkeyLen)
    If NLSkeyLen > 0 Then Me.Text = "General Tolerances"
    ReadUserSettings()
    Me.Width = 329
    Me.Height = 300

    RadioButton1.Text = MainNLS.GetNLString("Classes.ClassFine", NLSkeyLen)
    RadioButton2.Text = MainNLS.GetNLString("Classes.ClassMiddle", NLSkeyLen)
    RadioButton3.Text = MainNLS.GetNLString("Classes.ClassRough", NLSkeyLen)
    RadioButton4.Text = MainNLS.GetNLString("Classes.ClassVeryRough", NLSkeyLen)
    ' Uses the widest of the four localized captions for every button and every class column, so
    ' the captions fit and line up with their columns.
    Dim ButtonWidth As Integer = Math.Max(RadioButton1.PreferredSize.Width, RadioButton2.PreferredSize.Width)
    ButtonWidth = Math.Max(ButtonWidth, RadioButton3.PreferredSize.Width)
    ButtonWidth = Math.Max(ButtonWidth, RadioButton4.PreferredSize.Width)
    RadioButton1.Width = ButtonWidth
    RadioButton2.Width = ButtonWidth
    RadioButton3.Width = ButtonWidth
    RadioButton4.Width = ButtonWidth
    ' Each row holds the range label followed by one value per class; "-" marks a class with no
    ' value for that range. The grid builds its columns from Tolerance, and the rest of the form
    ' treats column 0 as the range and columns 1 to 4 as the classes in radio-button order.
    MyJunctions(0) = New Tolerance(MainNLS.GetNLString("Classes.Range", NLSkeyLen, "0,5", "3"), "±0,05", "±0,1", "±0,15", "-")
    MyJunctions(1) = New Tolerance(MainNLS.GetNLString("Classes.Range", NLSkeyLen, "3", "6"), "±0,05", "±0,1", "±0,2", "±0,5")
    MyJunctions(2) = New Tolerance(MainNLS.GetNLString("Classes.Range", NLSkeyLen, "6", "30"), "±0,1", "±0,2", "±0,5", "±1")
    MyJunctions(3) = New Tolerance(MainNLS.GetNLString("Classes.Range", NLSkeyLen, "30", "120"), "±0,15", "±0,3", "±0,8", "±1,5")
    MyJunctions(4) = New Tolerance(MainNLS.GetNLString("Classes.Range", NLSkeyLen, "120", "400"), "±0,2", "±0,5", "±1,2", "±2,5")
    MyJunctions(5) = New Tolerance(MainNLS.GetNLString("Classes.Range", NLSkeyLen, "400", "1000"), "±0,3", "±0,8", "±2", "±4")
    MyJunctions(6) = New Tolerance(MainNLS.GetNLString("Classes.Range", NLSkeyLen, "1000", "2000"), "±0,5", "±1,2", "±3", "±6")
    MyJunctions(7) = New Tolerance(MainNLS.GetNLString("Classes.Range", NLSkeyLen, "2000", "4000"), "-", "±2", "±4", "±8")
    DataGridTol.DataSource = MyJunctions

    Dim i As Integer
    For i = 0 To DataGridTol.Columns.Count - 1 Step 1
      DataGridTol.Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
    Next i
    ' This must run before any column is highlighted, or the highlight colors would be saved as
    ' the normal ones.
    GridCellStyle.BackColor = DataGridTol.Columns(1).DefaultCellStyle.BackColor
    GridCellStyle.ForeColor = DataGridTol.Columns(1).DefaultCellStyle.ForeColor

    DataGridTol.SelectionMode = DataGridViewSelectionMode.FullColumnSelect

    DataGridTol.Columns(0).Width = DataGridTol.Columns(0).GetPreferredWidth(DataGridViewAutoSizeColumnMode.AllCellsExceptHeader, False) + 10
    DataGridTol.Columns(1).Width = ButtonWidth + 4
    DataGridTol.Columns(2).Width = ButtonWidth + 4
    DataGridTol.Columns(3).Width = ButtonWidth + 4
    DataGridTol.Columns(4).Width = ButtonWidth + 4
    DataGridTol.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
    DataGridTol.Columns(0).DefaultCellStyle.BackColor = SystemColors.Info
    DataGridTol.Columns(0).DefaultCellStyle.ForeColor = SystemColors.InfoText

    ' Sizes the form so the whole grid fits with a 5-pixel margin, adding the frame size (outer
    ' size minus client size). For example, grid top 40, preferred height 200 and frame height 39
    ' give Height = 40 + 200 + 5 + 39 = 284.
    Me.Height = DataGridTol.Top + DataGridTol.PreferredSize.Height + 5 + (Me.Height - ClientSize.Height)
    Me.Width = DataGridTol.Left + DataGridTol.PreferredSize.Width + 5 + (Me.Width - ClientSize.Width)

    ' Each button's Left is the running sum of the column widths before it, so button N sits above
    ' class column N.
    RadioButton1.Left = DataGridTol.Left + DataGridTol.Columns(0).Width
    RadioButton2.Left = RadioButton1.Left + DataGridTol.Columns(1).Width
    RadioButton3.Left = RadioButton2.Left + DataGridTol.Columns(2).Width
    RadioButton4.Left = RadioButton3.Left + DataGridTol.Columns(3).Width
    ' Restores the last class used. Any stored value not matched here falls back to the first
    ' button.
    Select Case Config.Data.LastFunction
      Case GenTolData.FunctionType.Fine : RadioButton1.Select()
      Case GenTolData.FunctionType.Middle : RadioButton2.Select()
      Case GenTolData.FunctionType.Rough : RadioButton3.Select()
      Case GenTolData.FunctionType.VeryRough : RadioButton4.Select()
      Case Else : RadioButton1.Select()
    End Select

    ' Failing to set the status bar prompt is ignored so that loading can continue.
    Try
      'Statusbarmeldung
      m_SEAppl.StatusBar = MainNLS.GetNLString("MessageText.SelectDim", NLSkeyLen)
    Catch ex As Exception
    End Try

    WindowFloat.Checked = Config.Data.FormFloating
    MenuStrip1.ShowItemToolTips = True
    If WindowFloat.Checked Then
      WindowFloat.Image = ImagesPin.Images(1)
      WindowFloat.ToolTipText = MainNLS.GetNLString("ToolTips.WindowBind", NLSkeyLen)
      WindowFloat.BackColor = Color.White
    Else
      WindowFloat.Image = ImagesPin.Images(0)
      WindowFloat.ToolTipText = MainNLS.GetNLString("ToolTips.WindowUnBind", NLSkeyLen)
      WindowFloat.BackColor = Color.White
    End If

    SetFormMode(Me, m_SEAppl, False, Config.Data.FormFloating, Config.Data.FormLeft, Config.Data.FormTop)

    Try
      ' In the Part and SheetMetal environments, dimensions of the selected items are shown so
      ' they can be clicked. Errors, such as there being no active window, are ignored.
      Select Case m_SEAppl.ActiveEnvironment
        Case "Part", "SheetMetal"
          Show3DDimensions()
      End Select
    Catch ex As Exception

    End Try
  End Sub

  Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    ' The current position is stored in Config.Data before SaveUserSettings so that the saved
    ' settings include it.
    GetCurrentLocation(Me, Config.Data.FormFloating, Config.Data.FormLeft, Config.Data.FormTop)
    SaveUserSettings()
    MainNLS = Nothing
    ReleaseCOM(m_Mouse)
    Try '  dispatching enabled object
      ' Marks the command as finished. If m_SECommand is Nothing, the call throws and the error is
      ' swallowed.
      CType(m_SECommand, SolidEdgeFramework_VALRETIA.DISECommand).Done = True
    Catch ex As Exception

    End Try

    m_SEAppl = Nothing
  End Sub

  Private Sub Mouse_MouseDown(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal pWindowDispatch As Object, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object) Handles m_Mouse.MouseDown

    ' A click on empty space gives no graphic object, so it is ignored.
    If pGraphicDispatch IsNot Nothing Then

      ' The object's Type is read through late-bound reflection. Only dimensions are acted on, and
      ' every other type falls through.
      Dim elemType As SolidEdgeFramework_VALRETIA.ObjectType = pGraphicDispatch.GetType().InvokeMember("Type", Reflection.BindingFlags.GetProperty, Nothing, pGraphicDispatch, Nothing)
      '
      Select Case elemType
        Case ObjectType.igDimension
          Dim oDimension As SolidEdgeFrameworkSupport_VALRETIA.Dimension
          oDimension = CType(pGraphicDispatch, SolidEdgeFrameworkSupport_VALRETIA.Dimension)
          SetDim(oDimension, DataGridTol, MainNLS)
      End Select
    End If
  End Sub

  Private Sub WindowFloat_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WindowFloat.Click
    ' Saves the new floating state first, because SetFormMode reads it from Config.Data.
    Config.Data.FormFloating = WindowFloat.Checked
    Dim NLSkeyLen As Integer
    If WindowFloat.Checked Then
      WindowFloat.Image = ImagesPin.Images(1)
      WindowFloat.ToolTipText = MainNLS.GetNLString("ToolTips.WindowBind", NLSkeyLen)
      WindowFloat.BackColor = Color.White
    Else
      WindowFloat.Image = ImagesPin.Images(0)
      WindowFloat.ToolTipText = MainNLS.GetNLString("ToolTips.WindowUnBind", NLSkeyLen)
      WindowFloat.BackColor = Color.White
    End If

    ' The form is hidden while its window mode changes and shown again afterwards. Unlike the call
    ' in Load, this call passes True.
    Me.Hide()
    SetFormMode(Me, m_SEAppl, True, Config.Data.FormFloating, Config.Data.FormLeft, Config.Data.FormTop)
    Me.Show()
  End Sub

  Private Sub RadioButton_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged, RadioButton2.CheckedChanged, RadioButton3.CheckedChanged, RadioButton4.CheckedChanged
    Dim RadObj As RadioButton = CType(sender, RadioButton)
    ' The class is chosen by control name, so renaming a button breaks the mapping.
    Select Case RadObj.Name
      Case "RadioButton1" : Config.Data.LastFunction = GenTolData.FunctionType.Fine
      Case "RadioButton2" : Config.Data.LastFunction = GenTolData.FunctionType.Middle
      Case "RadioButton3" : Config.Data.LastFunction = GenTolData.FunctionType.Rough
      Case "RadioButton4" : Config.Data.LastFunction = GenTolData.FunctionType.VeryRough
    End Select

    ' The class value plus one is used as its column index, since column 0 holds the ranges. Only
    ' the button that is checked highlights a column; a call from a button being unchecked resets
    ' every class column to GridCellStyle.
    For i As Integer = 1 To DataGridTol.ColumnCount - 1
      If RadObj.Checked And i = Config.Data.LastFunction + 1 Then
        DataGridTol.Columns(i).DefaultCellStyle.ForeColor = SystemColors.HighlightText
        DataGridTol.Columns(i).DefaultCellStyle.BackColor = SystemColors.Highlight
      Else
        DataGridTol.Columns(i).DefaultCellStyle.ForeColor = GridCellStyle.ForeColor
        DataGridTol.Columns(i).DefaultCellStyle.BackColor = GridCellStyle.BackColor
      End If
    Next

  End Sub

  Public Sub Show3DDimensions()
    Dim i As Integer
    Dim oItem As Object

    ' SelectSet is indexed from 1. ShowDimensions is set on each item separately, and an item that
    ' rejects it is skipped without stopping the loop.
    If m_SEAppl.ActiveWindow.SelectSet.Count > 0 Then
      For i = 1 To m_SEAppl.ActiveWindow.SelectSet.Count
        Try
          oItem = m_SEAppl.ActiveWindow.SelectSet.Item(i)
          oItem.ShowDimensions = True
        Catch ex As Exception

        End Try
      Next
    End If
  End Sub
End Class
