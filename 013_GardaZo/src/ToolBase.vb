' Places the tool's form relative to the host application window and holds shared helpers for
' status text, the language folder, COM object type and release, and the registry path.
' SetFormMode either detaches the form to the desktop or makes it a child of the application
' window. It checks a stored position against the screens or the application rectangle, and falls
' back to FORM_DEF_X/FORM_DEF_Y when the position resolves to (0,0). In docked mode it records in
' TopDelta/LeftDelta how far the form landed from the requested position, and GetCurrentLocation
' adds that offset back so a saved position repeats the same request.
Imports SolidEdgeConstants_VALRETIA

Module ToolBase
    '/* *** Version of the tool ************** */
    Public Const MY_SE_VERSION As Integer = 219

    '/* *** Version of the tool ************** */
    Private Const ADDIN_SE_VERSION As String = "219"

    '/* *** Index of the tool in PBUOM ************** */
    Public Const MY_TOOL_INDEX As Integer = 8

    '/* *** Short name of the tool -> used for classed group key ************** */
    Public Const MY_SHORT_NAME As String = "Weld2D"

    '/* *** Name of the tool ************** */
    Public Const MY_NAME As String = "Welding Beads 2D"

    '/* *** Description of the tool ************** */
    Public Const MY_DESC As String = "Generate 2D welding bead lines along lines, arcs and circles"

    '/* *** GUID of the tool ************** */
    Public Const MY_TOOL_UID As String = "{DDF5D768-24A9-4cdf-8292-73E2EB9CB676}"

    '/* *** Default language of the tool ************** */
    Public Const MY_TOOL_DEFAULT_LANGUAGE As String = "en-US"

    ''' <summary>
    ''' Fallback form position used whenever a position resolves to (0,0); FORM_DEF_X also serves as
    ''' the margin trimmed from the application rectangle in GetFormAppPosition.
    ''' </summary>
    Public Const FORM_DEF_X As Integer = 10
    Public Const FORM_DEF_Y As Integer = 120

    ''' <summary>
    ''' Same field order as the Win32 RECT that GetWindowRect fills: edge coordinates, not width and
    ''' height.
    ''' </summary>
    Public Structure RECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure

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
    ''' <summary>
    ''' Set only in the docked branch of SetFormMode and read by GetCurrentLocation; they keep their
    ''' values between calls because they are module-level.
    ''' </summary>
    Private TopDelta As Integer
    Private LeftDelta As Integer

    Public Sub SetFormMode(ByRef ThisForm As Form, ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal Change As Boolean, ByVal FrmFloating As Boolean, ByRef FrmLeft As Integer, ByRef FrmTop As Integer)
        If FrmFloating = True Then
            ' On a mode change the form's current position becomes the one to restore, replacing
            ' the stored value passed in.
            If Change Then
                FrmLeft = ThisForm.Left
                FrmTop = ThisForm.Top
            End If
            SetParent(ThisForm.Handle, 0)
            GetFormScreenPosition(FrmLeft, FrmTop)
            ' (0,0) is the marker GetFormScreenPosition uses for a position on no screen, so a
            ' real position at the screen origin also ends up at the default.
            If FrmLeft = 0 And FrmTop = 0 Then
                FrmLeft = FORM_DEF_X
                FrmTop = FORM_DEF_Y
            End If
            ThisForm.Top = FrmTop
            ThisForm.Left = FrmLeft
        Else
            If Not SEAppl Is Nothing Then
                If Change Then
                    FrmLeft = ThisForm.Left
                    FrmTop = ThisForm.Top
                End If
                SetParent(ThisForm.Handle, SEAppl.hWnd)
                ' Only a stored position, not one just captured by a mode change, is checked
                ' against the application rectangle here.
                If Not Change Then
                    GetFormAppPosition(SEAppl, FrmLeft, FrmTop)
                    If FrmLeft = 0 And FrmTop = 0 Then
                        FrmLeft = FORM_DEF_X
                        FrmTop = FORM_DEF_Y
                    End If
                End If
                ThisForm.Top = FrmTop
                ThisForm.Left = FrmLeft
                ' Reading Top/Left back after assigning them captures any shift applied to the
                ' reparented form; e.g. requesting Top 120 and reading back 100 gives TopDelta 20.
                TopDelta = FrmTop - ThisForm.Top
                LeftDelta = FrmLeft - ThisForm.Left
                ' On a switch to docked mode the captured position is shifted by the deltas and
                ' checked like a stored one, and the form's actual position is then written back
                ' to the ByRef outputs.
                If Change Then
                    Dim st As Integer = FrmTop + TopDelta
                    Dim sl As Integer = FrmLeft + LeftDelta
                    GetFormAppPosition(SEAppl, sl, st)
                    If sl = 0 And st = 0 Then
                        sl = FORM_DEF_X
                        st = FORM_DEF_Y
                    End If
                    ThisForm.Top = st
                    ThisForm.Left = sl
                    FrmLeft = ThisForm.Left
                    FrmTop = ThisForm.Top
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reports the position to persist: a floating form reports Top/Left directly, a docked form
    ''' adds the deltas from the last SetFormMode so the value matches what was requested there.
    ''' </summary>
    Public Sub GetCurrentLocation(ByRef ThisForm As Form, ByVal FrmFloating As Boolean, ByRef FrmLeft As Integer, ByRef FrmTop As Integer)
        If FrmFloating = True Then
            FrmTop = ThisForm.Top
            FrmLeft = ThisForm.Left
        Else
            FrmTop = ThisForm.Top + TopDelta
            FrmLeft = ThisForm.Left + LeftDelta
        End If
    End Sub
    ''' <summary>
    ''' Converts edges to origin plus size, e.g. edges (100,50,900,650) give
    ''' Rectangle(100,50,800,600); a failed or unavailable call yields Rectangle.Empty.
    ''' </summary>
    Public Function GetWindowRectangle(ByVal WinHandle As Integer) As System.Drawing.Rectangle
        Dim WinRect As RECT
        If GetWindowRect(WinHandle, WinRect) = 0 Then
            Return System.Drawing.Rectangle.Empty
        End If
        Return New System.Drawing.Rectangle(WinRect.Left, WinRect.Top, WinRect.Right - WinRect.Left, WinRect.Bottom - WinRect.Top)
    End Function

    ''' <summary>
    ''' Zeroes both coordinates unless the point lies inside the bounds of at least one screen.
    ''' </summary>
    Private Sub GetFormScreenPosition(ByRef xPos As Integer, ByRef yPos As Integer)
        Dim sp As New System.Drawing.Point(xPos, yPos)
        Dim bx As Boolean = False

        Dim Screens As Screen() = Screen.AllScreens() 'System.Windows.Forms.Screen
        For Each oScreen As Screen In Screens
            If oScreen.Bounds.Contains(sp) Then
                bx = True
            End If
        Next
        If Not bx Then
            xPos = 0
            yPos = 0
        End If

    End Sub
    ''' <summary>
    ''' Adds the application window origin plus fixed offsets of 4 and 65 to the position, then
    ''' tests it against the window rectangle shrunk by FORM_DEF_X in width and height. Example: a
    ''' window at (100,50) sized 800x600 and a stored (10,120) give point (114,235), inside the
    ''' 790x590 rectangle, so it is kept; a stored (900,0) gives x 1004, beyond the right edge 890,
    ''' so both become 0. An empty rectangle also zeroes both.
    ''' </summary>
    Private Sub GetFormAppPosition(ByRef oApp As SolidEdgeFramework_VALRETIA.Application, ByRef xPos As Integer, ByRef yPos As Integer)
        Dim WinRect As System.Drawing.Rectangle
        WinRect = GetWindowRectangle(oApp.hWnd)
        Dim sp As New System.Drawing.Point(xPos + 4 + WinRect.Left, yPos + 65 + WinRect.Top)
        If WinRect.Width = 0 And WinRect.Height = 0 Then
            xPos = 0
            yPos = 0
        Else
            If WinRect.Width > FORM_DEF_X Then WinRect.Width = WinRect.Width - FORM_DEF_X
            If WinRect.Height > FORM_DEF_X Then WinRect.Height = WinRect.Height - FORM_DEF_X
            If Not WinRect.Contains(sp) Then
                xPos = 0
                yPos = 0
            End If
        End If
        WinRect = System.Drawing.Rectangle.Empty
        sp = System.Drawing.Point.Empty
    End Sub
    '---------------------------------------------------------------------------------------
    ' Procedure : SetStatusBar
    ' Purpose   : Update the SE status line
    '---------------------------------------------------------------------------------------
    '
    Friend Sub SetStatusBar(ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal text As String)
        ' Any failure to write the status bar is swallowed so that status text cannot interrupt a
        ' command step.
        Try
            SEAppl.StatusBar = text
        Catch ex As Exception
        End Try
    End Sub
    '------------------------------------------------------------------------------
    '   Procedure Name   : GetLanguageSource
    '
    Friend Function GetLanguageSource(ByVal Startpath As String) As String
        Dim strTemp As String = ""
        Dim dirInfo As New System.IO.DirectoryInfo(Startpath)
        Dim MyStartPath As String
        ' A start folder named tools in any case is replaced by its parent, e.g. Base\Tools gives
        ' Base\Languages, while Base\Bin gives Base\Bin\Languages.
        If dirInfo.Name.ToLower = "tools" Then
            MyStartPath = dirInfo.Parent.FullName
        Else
            MyStartPath = dirInfo.FullName
        End If
        MyStartPath = MyStartPath & "\Languages"
        strTemp = MyStartPath
        dirInfo = Nothing
        Return strTemp
    End Function
    '---------------------------------------------------------------------------------------
    ' Procedure : GetObjectType
    ' Purpose   : Get the type of the input object
    '---------------------------------------------------------------------------------------
    '
    Friend Function GetObjectType(ByVal oIn As Object) As SolidEdgeFramework_VALRETIA.ObjectType
        ' Reads the object's Type property late-bound through reflection, so any object exposing
        ' it works; an object without it makes InvokeMember throw to the caller.
        Dim oType As Type = oIn.GetType()
        Dim nType As Integer = oType.InvokeMember("Type", System.Reflection.BindingFlags.GetProperty, Nothing, oIn, Nothing)
        Return CType(nType, SolidEdgeFramework_VALRETIA.ObjectType)
    End Function
    '------------------------------------------------------------------------------
    '   Procedure Name   : RegistryPath
    '
    Friend Function RegistryPath() As String
        ' The version segment comes from MY_SE_VERSION, so a build for another host version uses a
        ' separate key.
        Dim strTemp As String = "VALRETIA\SE Tools\Version " + CStr(MY_SE_VERSION) + "\Tools\Weld2D"
        Return strTemp
    End Function
    '------------------------------------------------------------------------------
    '   Procedure Name   : ReleaseCOM
    '
    Friend Sub ReleaseCOM(ByVal this As Object)
        ' Only COM wrappers are released; Nothing and ordinary managed objects are ignored.
        If Not (this Is Nothing) AndAlso System.Runtime.InteropServices.Marshal.IsComObject(this) Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(this)
        End If
    End Sub

End Module
