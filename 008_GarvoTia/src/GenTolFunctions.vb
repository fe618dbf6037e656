' Applies general tolerances to drawing dimensions. SetDim converts a dimension's value to
' millimetres and picks the size-range row of a tolerance grid. It then reads the cell in the
' column set by the stored LastFunction setting, highlights that row, and writes the cell text as
' both upper and lower tolerance. User settings live in the shared Config object, which
' ReadUserSettings or SaveUserSettings create on first use; ReadUserSettings must run before
' SetDim, because SetDim reads Config.Data.LastFunction. GenTolData holds the saved form position,
' floating flag and last tolerance class, and Tolerance holds one range with its four class
' values.
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeConstants_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports VALRETIA
Imports GarvoTia.ToolBase
Imports System.Windows.Forms


''' <summary>
''' Holds one size range with its Fine, Middle, Rough and VeryRough values as strings; the
''' constructor takes untyped arguments and stores each in its CStr form.
''' </summary>
Public Class Tolerance
    Private m_Range As String
    Private m_Fine As String
    Private m_Middle As String
    Private m_Rough As String
    Private m_VeryRough As String

    Public Sub New(ByVal Range, ByRef Fine, ByVal Middle, ByVal Rough, ByVal VeryRough)
        m_Range = CStr(Range)
        m_Fine = CStr(Fine)
        m_Middle = CStr(Middle)
        m_Rough = CStr(Rough)
        m_VeryRough = CStr(VeryRough)
    End Sub

    Property Range() As String
        Get
            Range = m_Range
        End Get
        Set(ByVal Value As String)
            m_Range = Value
        End Set
    End Property

    Property Fine() As String
        Get
            Fine = m_Fine
        End Get
        Set(ByVal Value As String)
            m_Fine = Value
        End Set
    End Property

    Property Middle() As String
        Get
            Middle = m_Middle
        End Get
        Set(ByVal Value As String)
            m_Middle = Value
        End Set
    End Property

    Property Rough() As String
        Get
            Rough = m_Rough
        End Get
        Set(ByVal Value As String)
            m_Rough = Value
        End Set
    End Property

    Property VeryRough() As String
        Get
            VeryRough = m_VeryRough
        End Get
        Set(ByVal Value As String)
            m_VeryRough = Value
        End Set
    End Property
End Class


Module GenTolFunctions

#Region "Konstanten"
    Private Const CONF_DIM_COUNT As String = "DimCount"
#End Region

#Region "Properties"
    ' 1. Konfigurationsitems ueber Konfigurationsdatei
    ' ==========================================================================================================
    ' Allgemeine variablen ...
    ' Konfigurationsdatei
    Friend Property Config As CustomOptions = Nothing
#End Region

#Region "Benutzerkonfiguration lesen und speichern"

    ' Benutzerkonfiguration laden
    Public Sub ReadUserSettings()

        'Kein Objekt vorhanden? Dann eines erzeugen
        If Config Is Nothing Then
            ' Created on first use, so reading works whether or not SaveUserSettings ran before.
            Config = New CustomOptions
        End If

        ' Benutzerdaten lesen
        Config.ReadMyUserChanges()

        'Parameter aufbereiten ...
        If Config.Data.FormTop < 0 Then
            ' Negative positions are clamped to 0 on their own, e.g. a stored top of -20 becomes 0
            ' while a positive left is kept as it is.
            Config.Data.FormTop = 0
        End If

        If Config.Data.FormLeft < 0 Then
            Config.Data.FormLeft = 0
        End If

    End Sub

    ' Die Einstellungen der Benutzer speichern
    Public Sub SaveUserSettings()
        'Kein Objekt vorhanden? Dann eines erzeugen
        If Config Is Nothing Then
            ' If nothing was read first, a freshly created CustomOptions is saved with whatever
            ' data it starts with.
            Config = New CustomOptions
        End If

        'Benutzerdaten sichern
        Config.SaveMyUserChanges()

    End Sub
#End Region

#Region "Globale Funktionen"

    Private Declare Function GetDC Lib "user32" (ByVal hwnd As Integer) As Integer
    Private Declare Function ReleaseDC Lib "user32" (ByVal hwnd As Integer, ByVal hdc As Integer) As Integer
    Private Declare Function GetDeviceCaps Lib "gdi32" (ByVal hdc As Integer, ByVal nIndex As Integer) As Integer
    Private Const LOGPIXELSX As Integer = 88
    Private Const LOGPIXELSY As Integer = 90

    ' Bildschirmauflösung ermitteln
    Public Function GetDisplayResolution() As Integer

        Dim hDC As Integer
        Dim RetVal As Integer
        ' hDC is never assigned, so GetDC receives 0, which in Win32 returns the device context of
        ' the whole screen; the same 0 handle goes back to ReleaseDC.
        RetVal = GetDC(hDC)
        ' LOGPIXELSX asks GDI for logical pixels per inch across the screen, e.g. 96 at 100 %
        ' scaling.
        Dim Resolution As Integer = GetDeviceCaps(RetVal, LOGPIXELSX)
        ReleaseDC(hDC, RetVal)
        Return Resolution

    End Function

    ' Holen des Dimension-Wertes und Aufbau des gewünschen DimStrings
    Public Sub SetDim(ByRef SelectedDim As Dimension, ByRef Grid As DataGridView, ByRef My_NLS As VALRETIA.Framework.Text.NLS)

        ' Any exception, e.g. from an out-of-range row or an empty grid cell, is swallowed by the
        ' empty Catch, and the dimension keeps whatever was already set on it.
        Try
            With SelectedDim
                Dim DimString As String = ""

                ' Angular dimensions skip the lookup, so DimString stays empty and the dimension
                ' is left untouched.
                If SelectedDim.DimensionType <> DimTypeConstants.igAngularDim Then
                    Dim DimValue As Double = SelectedDim.Value * 1000 ' Wegen Anzeige in mm
                    Dim row As Integer = -1

                    ' Each branch covers lower < value <= upper, except row 0, which also includes
                    ' 0.5. For example, a value of 0.025 gives 25 mm and row 2. Values below 0.5
                    ' mm or above 4000 mm leave row at -1, so Grid.Rows(-1) in AbfrageFeld throws
                    ' and the Catch ends the method.
                    If DimValue >= 0.5 And DimValue <= 3 Then : row = 0
                    ElseIf DimValue > 3 And DimValue <= 6 Then : row = 1
                    ElseIf DimValue > 6 And DimValue <= 30 Then : row = 2
                    ElseIf DimValue > 30 And DimValue <= 120 Then : row = 3
                    ElseIf DimValue > 120 And DimValue <= 400 Then : row = 4
                    ElseIf DimValue > 400 And DimValue <= 1000 Then : row = 5
                    ElseIf DimValue > 1000 And DimValue <= 2000 Then : row = 6
                    ElseIf DimValue > 2000 And DimValue <= 4000 Then : row = 7
                    End If

                    ' The stored tolerance class in Config.Data.LastFunction decides which grid
                    ' column is read.
                    DimString = AbfrageFeld(Grid, row, Config.Data.LastFunction)
                    ' Runs only after a successful lookup, so a failed read leaves the previous
                    ' highlighting in place.
                    HighlightRow(Grid, row)
                End If

                ' Ist das Ergebnis ein Leerstring, dann ist hier Schluss
                If DimString <> "" Then
                    ' For a dimension using a standard limit-and-fit tolerance, that mode is
                    ' switched off first and missing tolerances are set to "0" before both are
                    ' overwritten with the looked-up text.
                    If .UseStandardLimitAndFitTolerance Then
                        .UseStandardLimitAndFitTolerance = False
                        .DisplayType = DimDispTypeConstants.igClassAndToleranceDisplay
                        If IsNothing(.PrimaryUpperTolerance) = True Then .PrimaryUpperTolerance = "0"
                        If IsNothing(.PrimaryLowerTolerance) = True Then .PrimaryLowerTolerance = "0"
                        Dim temp As String
                        temp = .PrimaryUpperTolerance
                        temp = .PrimaryLowerTolerance
                        .PrimaryUpperTolerance = DimString
                        .PrimaryLowerTolerance = DimString
                    Else
                        .DisplayType = DimDispTypeConstants.igClassAndToleranceDisplay
                        .PrimaryUpperTolerance = DimString
                        .PrimaryLowerTolerance = DimString
                    End If
                End If
            End With

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Only the first cell of the chosen row turns coral on black; every other row's first cell is
    ''' reset to the system info colours, so a row of -1 clears any highlight.
    ''' </summary>
    Private Sub HighlightRow(ByRef Grid As DataGridView, ByVal row As Integer)
        Dim i As Integer
        For i = 0 To Grid.Rows.Count - 1
            If i = row Then
                Grid.Rows(i).Cells(0).Style.BackColor = Drawing.Color.Coral
                Grid.Rows(i).Cells(0).Style.ForeColor = Drawing.Color.Black
            Else
                Grid.Rows(i).Cells(0).Style.BackColor = SystemColors.Info
                Grid.Rows(i).Cells(0).Style.ForeColor = SystemColors.InfoText
            End If
        Next

    End Sub
    ''' <summary>
    ''' Returns the text of the cell at Row and column TolType + 1, so column 0 is never read; e.g.
    ''' TolType Middle (1) reads column 2. A cell holding just "-" yields an empty string, which
    ''' SetDim treats as no tolerance; otherwise the first character is dropped. A cell whose Value
    ''' is Nothing makes ToString throw.
    ''' </summary>
    Public Function AbfrageFeld(ByRef Grid As DataGridView, ByVal Row As Integer, ByVal TolType As Integer) As String

        'Zahlenstring herauslösen
        Dim sTol As String
        sTol = Grid.Rows(Row).Cells(TolType + 1).Value.ToString

        ' if-then-else für den Umgang mit den Minuszeichen
        If sTol = "-" Then
            AbfrageFeld = ""
        Else
            ' Zeichen String carven
            AbfrageFeld = sTol.Substring(1)
        End If

    End Function
#End Region

End Module

#Region "Konfiguration aus config.xml"
''' <summary>
''' Settings kept in Config.Data; the System.ComponentModel attributes supply the category, display
''' name and description that property-browsing UI shows for each value.
''' </summary>
Friend Class GenTolData
    ' 1. space Werte für Konfigurationsitems ueber Konfigurationsdatei
    ' ==========================================================================================================

    Public Enum FunctionType
        ''' <summary>
        ''' The numeric values serve directly as column offsets in AbfrageFeld: Fine reads grid
        ''' column 1, VeryRough column 4.
        ''' </summary>
        Fine = 0
        Middle = 1
        Rough = 2
        VeryRough = 3
    End Enum

    ' Form-Settings von config.xml
    <System.ComponentModel.Category("GenTol"), System.ComponentModel.DisplayName("FormTop"), System.ComponentModel.Description("Position top")> _
    Public Property FormTop As Integer = 0
    <System.ComponentModel.Category("GenTol"), System.ComponentModel.DisplayName("FormLeft"), System.ComponentModel.Description("Position left")> _
    Public Property FormLeft As Integer = 0
    <System.ComponentModel.Category("GenTol"), System.ComponentModel.DisplayName("FormFloat"), System.ComponentModel.Description("Is formular floating")> _
    Public Property FormFloating As Boolean = True

    ' Tool-Settings
    <System.ComponentModel.Category("GenTol"), System.ComponentModel.DisplayName("LastFunction"), System.ComponentModel.Description("Last function")> _
    Public Property LastFunction As FunctionType = FunctionType.Fine
End Class
#End Region
