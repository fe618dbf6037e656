Imports SolidEdgeConstants_VALRETIA
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA

Imports System.Reflection
Imports System.IO
Imports System.Windows.Forms


Module ToolBase

#Region "Konstanten"
    ' Grundsätzliches zum Tool 
    Public Const MY_SE_VERSION As Integer = 219
    Public Const MY_TOOL_INDEX As Integer = 2
    Public Const MY_SHORT_NAME As String = "GenTol"
    Public Const MY_NAME As String = "General Tolerances"
    Public Const MY_DESC As String = "Assign tolerances to dimensions (Values like DIN ISO 2768-1)"
    Public Const MY_TOOL_UID = "{D92A9F6B-8871-4e55-B0DC-7B8BF5F6BF47}"
    Public Const MY_TOOL_DEFAULT_LANGUAGE As String = "en-US"
    ' Kommandosatz Definitionen
    Public Const FORM_DEF_X As Integer = 10
    Public Const FORM_DEF_Y As Integer = 120
#End Region

    ''' <summary>
    ''' Passed by reference to GetWindowRect, which fills four 32-bit values in this order; the
    ''' field order must stay as is.
    ''' </summary>
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    ''' <summary>
    ''' Difference between the position asked for and the one the docked form reports;
    ''' GetCurrentLocation adds it back.
    ''' </summary>
    Private TopDelta As Integer
    Private LeftDelta As Integer

    ' Form floating 
    ' http://www.vbforums.com/archive/index.php/t-665066.html
    Private Declare Auto Function SetParentNative Lib "user32.dll" Alias "SetParent" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
    Private Declare Function GetWindowRectNative Lib "user32.dll" Alias "GetWindowRect" (ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer

    ' The user32 calls exist on Windows only; elsewhere the form stays a top-level window and the
    ' application window reports no rectangle (0), so the default position is taken.
    Private Function SetParent(ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
        Try
            Return SetParentNative(hWndChild, hWndNewParent)
        Catch ex As Exception When TypeOf ex Is EntryPointNotFoundException OrElse TypeOf ex Is DllNotFoundException
            Return 0
        End Try
    End Function

    Private Function GetWindowRect(ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer
        Try
            Return GetWindowRectNative(hwnd, lpRect)
        Catch ex As Exception When TypeOf ex Is EntryPointNotFoundException OrElse TypeOf ex Is DllNotFoundException
            Return 0
        End Try
    End Function

#Region "Funktionsdefinitionen"

    ''' <summary>
    ''' With Change set, the current position is saved before reparenting, while it is still in
    ''' the old mode's coordinates.
    ''' </summary>
    Public Sub SetFormMode(ByRef ThisForm As Form, ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal Change As Boolean, ByVal FrmFloating As Boolean, ByRef FrmLeft As Integer, ByRef FrmTop As Integer)

        ' vorher schnell Position speichern ...
        If FrmFloating Then

            If Change Then
                FrmLeft = ThisForm.Left
                FrmTop = ThisForm.Top
            End If

            ' Das Formular frei schwebend ...
            SetParent(ThisForm.Handle, 0)
            ' Zeroes the position when its top-left point lies on no screen, so the defaults
            ' below apply.
            GetFormScreenPosition(FrmLeft, FrmTop)

            ' ggf Defaultwerte laden
            If FrmLeft = 0 And FrmTop = 0 Then
                FrmLeft = FORM_DEF_X
                FrmTop = FORM_DEF_Y
            End If

            ThisForm.Top = FrmTop
            ThisForm.Left = FrmLeft

        Else
            ' Without an application, the docked mode leaves the form where it is.
            If Not SEAppl Is Nothing Then

                'Kein Windows von Interesse
                If Change Then
                    FrmLeft = ThisForm.Left
                    FrmTop = ThisForm.Top
                End If

                ' Das Formular auf den SE-Hintergrund setzen
                SetParent(ThisForm.Handle, SEAppl.hWnd)

                If Not Change Then

                    'Position einlesen an der zuletzt das Formular bei SE Verwendung war
                    GetFormAppPosition(SEAppl, FrmLeft, FrmTop)

                    ' ggf Defaultwerte laden
                    If FrmLeft = 0 And FrmTop = 0 Then
                        FrmLeft = FORM_DEF_X
                        FrmTop = FORM_DEF_Y
                    End If

                End If

                ThisForm.Top = FrmTop
                ThisForm.Left = FrmLeft

                ' Laufzeit-Delta ermitteln
                TopDelta = FrmTop - ThisForm.Top
                LeftDelta = FrmLeft - ThisForm.Left

                ' The saved position came from the floating mode, so it is checked against the
                ' application window before use.
                If Change Then

                    'Position einlesen an der zuletzt das Formular bei SE Verwendung war
                    Dim xPos = FrmLeft + LeftDelta
                    Dim yPos = FrmTop + TopDelta
                    GetFormAppPosition(SEAppl, xPos, yPos)

                    ' ggf Defaultwerte laden
                    If xPos = 0 And yPos = 0 Then
                        xPos = FORM_DEF_X
                        yPos = FORM_DEF_Y
                    End If

                    ThisForm.Top = yPos
                    ThisForm.Left = xPos
                    ' Endgültige Position muss gespeichert werden ...
                    FrmLeft = ThisForm.Left
                    FrmTop = ThisForm.Top

                End If

            End If

        End If

    End Sub
    ''' <summary>
    ''' When docked, adds the delta back, so the stored values match what SetFormMode set.
    ''' </summary>
    Public Sub GetCurrentLocation(ByRef ThisForm As Form, ByVal FrmFloating As Boolean, ByRef FrmLeft As Integer, ByRef FrmTop As Integer)

        If FrmFloating Then
            FrmTop = ThisForm.Top
            FrmLeft = ThisForm.Left
        Else
            FrmTop = ThisForm.Top + TopDelta
            FrmLeft = ThisForm.Left + LeftDelta
        End If

    End Sub
    Public Function GetWindowRectangle(ByVal WinHandle As Integer) As Rectangle
        Dim r As RECT
        ' This line initializes all values onto the stack!
        If GetWindowRect(CInt(WinHandle), r) = 0 Then
            ' Rectangle is a structure, so this returns an all-zero rectangle;
            ' GetFormAppPosition treats zero size as failure.
            Return Nothing
        End If
        Return New Rectangle(r.Left, r.Top, r.Right - r.Left, r.Bottom - r.Top)
    End Function

    ''' <summary>
    ''' Only the top-left corner is tested, so a form can count as visible while mostly off
    ''' screen.
    ''' </summary>
    Private Sub GetFormScreenPosition(ByRef xPos As Integer, ByRef yPos As Integer)

        ' Ist das Formular noch auf diesem Bildschirm
        Dim p As Point = New Point(xPos, yPos)
        Dim res As Boolean = False

        ' Sichtbarkeit überprüfen
        For Each s As Screen In Screen.AllScreens
            If s.Bounds.Contains(p) Then
                res = True
            End If
        Next

        If Not res Then
            xPos = 0
            yPos = 0
        End If

    End Sub

    Private Sub GetFormAppPosition(ByRef oApp As SolidEdgeFramework_VALRETIA.Application, ByRef xPos As Integer, ByRef yPos As Integer)

        ' Ist das Formular noch auf dieser Anwendung
        Dim r As Rectangle = GetWindowRectangle(oApp.hWnd)
        ' Screen point from the window origin plus the stored offset, e.g. r.Left 100 and xPos
        ' 10 give 114.
        Dim p As Point = New Point(xPos + 4 + r.Left, yPos + 65 + r.Top) '+4 und +65 da der Rand und Titelleiste vom Formular ansonsten oft oben Links außerhalb liegen...

        If r.Width = 0 And r.Height = 0 Then
            xPos = 0
            yPos = 0
        Else
            ' FORM_DEF_X also serves as the trim, e.g. a width of 800 is tested as 790; sizes
            ' of 10 or less are left as they are.
            If r.Width > FORM_DEF_X Then r.Width -= FORM_DEF_X ' es gibt einen schmalen Rand, der nicht sichtbar ist.
            If r.Height > FORM_DEF_X Then r.Height -= FORM_DEF_X

            'Sichtbarkeit überprüfen
            If Not r.Contains(p) Then
                xPos = 0
                yPos = 0
            End If
        End If

        r = Nothing
        p = Nothing

    End Sub

    ''' <summary>
    ''' If the start folder is named "tools" in any case, Languages is taken from its parent,
    ''' e.g. ...\Tools gives ...\Languages.
    ''' </summary>
    Friend Function GetLanguageSource(ByVal Startpath As String) As String

        Dim retVal As String = ""
        Dim ContextPath As String

        Dim di As New DirectoryInfo(Startpath)
        If di.Name.ToLower = "tools" Then
            ContextPath = di.Parent.FullName
        Else
            ContextPath = di.FullName
        End If
        ContextPath &= "\Languages"

        retVal = ContextPath
        di = Nothing

        Return retVal

    End Function

    ' VALRETIAToolsPath als Replace-Punkt Register eintragen
    Friend Function RegistryPath() As String

        ' With the current constants this gives "VALRETIA\SE Tools\Version 219\Tools\GenTol".
        Return "VALRETIA\SE Tools\Version " & MY_SE_VERSION & "\Tools\" & MY_SHORT_NAME

    End Function

    ''' <summary>
    ''' this is passed ByVal, so the caller's reference is left as it is and must be cleared by
    ''' the caller.
    ''' </summary>
    Friend Sub ReleaseCOM(ByVal this As Object)

        If Not this Is Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(this) Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(this)
            this = Nothing
        End If

    End Sub

#End Region

End Module
