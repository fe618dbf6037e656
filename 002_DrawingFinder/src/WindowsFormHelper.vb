' Places a tool form either floating as a top-level window in screen coordinates or docked as a
' child of the host window, keeping it inside a screen working area or the host window. Each
' user32 call goes through a wrapper that turns a missing library or entry point into a zero or
' False result. SetFormMode sets the shared offsets, deltas, recorded parent position and
' maximized flag, which GetCurrentLocation later reads and updates, so SetFormMode must run first.
' Being Shared, these fields track one form at a time.
Imports System.Runtime.InteropServices
Friend NotInheritable Class WindowsFormHelper
#Region "Dlls"
    'Retrieves the active Window
    <DllImport("user32.dll", EntryPoint:="GetForegroundWindow", SetLastError:=True)> _
    Private Shared Function GetForegroundWindowNative() As IntPtr
    End Function

    Private Declare Auto Function SetParentNative Lib "user32.dll" Alias "SetParent" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer

    Private Declare Function GetWindowRectNative Lib "user32.dll" Alias "GetWindowRect" (ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer
    ''' <summary>
    ''' Win32 RECT layout: Right and Bottom are edge coordinates, not sizes, and GetWindowRectangle
    ''' turns them into width and height.
    ''' </summary>
    Private Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    <DllImport("user32.dll", EntryPoint:="GetWindowInfo", SetLastError:=True)> _
    Private Shared Function GetWindowInfoNative(hwnd As IntPtr, ByRef pwi As WINDOWINFO) As Boolean
    End Function

    ' The user32 calls exist on Windows only; elsewhere the form stays a top-level window and
    ' window rectangles are empty, so the stored or default position is taken.
    Private Shared Function GetForegroundWindow() As IntPtr
        Try
            Return GetForegroundWindowNative()
        Catch ex As Exception When TypeOf ex Is EntryPointNotFoundException OrElse TypeOf ex Is DllNotFoundException
            Return IntPtr.Zero
        End Try
    End Function

    Private Shared Function SetParent(ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
        Try
            Return SetParentNative(hWndChild, hWndNewParent)
        Catch ex As Exception When TypeOf ex Is EntryPointNotFoundException OrElse TypeOf ex Is DllNotFoundException
            Return 0
        End Try
    End Function

    Private Shared Function GetWindowRect(ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer
        Try
            Return GetWindowRectNative(hwnd, lpRect)
        Catch ex As Exception When TypeOf ex Is EntryPointNotFoundException OrElse TypeOf ex Is DllNotFoundException
            Return 0
        End Try
    End Function

    Private Shared Function GetWindowInfo(hwnd As IntPtr, ByRef pwi As WINDOWINFO) As Boolean
        Try
            Return GetWindowInfoNative(hwnd, pwi)
        Catch ex As Exception When TypeOf ex Is EntryPointNotFoundException OrElse TypeOf ex Is DllNotFoundException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Follows the Win32 WINDOWINFO layout field for field; Win32 requires cbSize to hold the
    ''' structure size before GetWindowInfo fills it.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure WINDOWINFO
        Public cbSize As Int32
        Public rcWindow As RECT
        Public rcClient As RECT
        Public dwStyle As Int32
        Public dwExStyle As Int32
        Public dwWindowStatus As UInt32
        Public cxWindowBorders As UInt32
        Public cyWindowBorders As UInt32
        Public atomWindowType As UInt16
        Public wCreatorVersion As Int16
    End Structure

#End Region
    ''' <summary>
    ''' True while the form floats and its position is in screen coordinates; False once SetFormMode
    ''' docks it.
    ''' </summary>
    Friend Shared UseScreenCoordinates As Boolean
    ''' <summary>
    ''' xOff and yOff are zero when floating. When docked they hold the negated sum of the delta and
    ''' the host window's screen position, and GetCurrentLocation uses them when the host switches
    ''' between maximized and normal.
    ''' </summary>
    Private Shared xOff As Integer
    Private Shared yOff As Integer
    ''' <summary>
    ''' Whether the host was maximized when its position was last recorded.
    ''' </summary>
    Private Shared ParentFullScreen As Boolean

    ''' <summary>
    ''' Added to the form's reported Left and Top to get the stored coordinates; they absorb the gap
    ''' between the requested and the reported location after docking.
    ''' </summary>
    Friend Shared TopDelta As Integer = 0
    Friend Shared LeftDelta As Integer = 0

    ''' <summary>
    ''' Host window screen position at the last measurement, which GetCurrentLocation compares
    ''' against to detect that the host moved.
    ''' </summary>
    Friend Shared ParentTop As Integer = 0
    Friend Shared ParentLeft As Integer = 0

    ''' <summary>
    ''' Used in place of a docked position that comes out as exactly 0,0.
    ''' </summary>
    Friend Shared DefaultTopOffset As Integer = 0
    Friend Shared DefaultLeftOffset As Integer = 0

    Public Shared Function IsActiveWindow(SEAppl As SolidEdgeFramework_VALRETIA.Application) As Boolean
        Dim ActWin As IntPtr = GetForegroundWindow
        Return (SEAppl.hWnd = CInt(ActWin))
    End Function

    Public Shared Sub SetFormMode(ByRef ThisForm As Form, SEAppl As SolidEdgeFramework_VALRETIA.Application, Change As Boolean, FrmFloating As Boolean, ByRef FrmLeft As Integer, ByRef FrmTop As Integer)
        If FrmFloating Then
            ' When switching mode, the form's current location becomes the stored one before the
            ' form is detached from any parent.
            If Change Then
                FrmLeft = ThisForm.Left
                FrmTop = ThisForm.Top
                ' A parent handle of 0 makes the form a top-level window again.
                SetParent(CInt(ThisForm.Handle), 0)
            End If
            UseScreenCoordinates = True
            Dim rect As Rectangle = GetWindowRectangle(CInt(ThisForm.Handle))
            ' Only the stored top-left point is checked against all screens; if it lies on none,
            ' it is pulled into the primary working area using the form's size.
            GetFormScreenPosition(FrmLeft, FrmTop, rect)
            ThisForm.Location = New Point(FrmLeft, FrmTop)
            xOff = 0
            yOff = 0
        Else
            Dim xPosScreen As Integer, yPosScreen As Integer

            ' With no host application the docked branch does nothing, leaving the form and all
            ' shared fields as they were.
            If SEAppl IsNot Nothing Then
                GetAppPosition(SEAppl, xPosScreen, yPosScreen)
                ParentFullScreen = (SEAppl.WindowState = SolidEdgeFramework_VALRETIA.SeWindowState.seWindowStateMaximize)
                If Change Then
                    FrmLeft = ThisForm.Left
                    FrmTop = ThisForm.Top
                End If
                UseScreenCoordinates = False
                ' Once parented, the form's location is taken relative to the host window, which
                ' is why the stored position is clamped against the host below.
                SetParent(CInt(ThisForm.Handle), SEAppl.hWnd)
                Dim rect As Rectangle = GetWindowRectangle(CInt(ThisForm.Handle))
                If Not Change Then
                    GetFormAppPosition(SEAppl, rect, FrmLeft, FrmTop)
                    ' A stored position of exactly 0,0 counts as unset and is replaced by the
                    ' default offsets.
                    If FrmLeft = 0 And FrmTop = 0 Then
                        FrmLeft = DefaultLeftOffset
                        FrmTop = DefaultTopOffset
                    End If
                End If
                ThisForm.Location = New Point(FrmLeft, FrmTop)
                ' The deltas measure how far the reported location lands from the requested one:
                ' asking for 100 and reading back 92 gives LeftDelta 8. With the host at screen x
                ' 200, xOff then becomes 0 - 8 - 200 = -208.
                LeftDelta = 0 - (ThisForm.Left - FrmLeft)
                TopDelta = 0 - (ThisForm.Top - FrmTop)
                'Bei Fullscreen wird das Parent früher angehalten
                xOff = 0 - LeftDelta - xPosScreen
                yOff = 0 - TopDelta - yPosScreen
                ParentLeft = xPosScreen
                ParentTop = yPosScreen
                ' When switching into docked mode, the location captured before parenting plus the
                ' deltas is clamped inside the host and applied, and the form's resulting location
                ' becomes the stored one.
                If Change Then
                    Dim Top As Integer = FrmTop + TopDelta
                    Dim Left As Integer = FrmLeft + LeftDelta
                    GetFormAppPosition(SEAppl, rect, Left, Top)
                    If Left = 0 And Top = 0 Then
                        Left = DefaultLeftOffset
                        Top = DefaultTopOffset
                    End If
                    ThisForm.Location = New Point(Left, Top)
                    FrmLeft = ThisForm.Left
                    FrmTop = ThisForm.Top
                End If
            End If
        End If
    End Sub
    Public Shared Sub RemoveFormFromParent(ByRef ThisForm As Form)
        If ThisForm IsNot Nothing Then
            SetParent(CInt(ThisForm.Handle), 0)
        End If
    End Sub

    Public Shared Sub GetCurrentLocation(ThisForm As Form, SEAppl As SolidEdgeFramework_VALRETIA.Application, FrmFloating As Boolean, ByRef FrmLeft As Integer, ByRef FrmTop As Integer)
        If Not FrmFloating Then
            ' Docked forms measure the host again; if it has not moved since the last record, the
            ' stored position is just the form location plus the deltas.
            Dim ApplClientRect As Rectangle = GetWindowRectangle(SEAppl.hWnd)
            Dim xPosScreen As Integer = ApplClientRect.X - ParentLeft
            Dim yPosScreen As Integer = ApplClientRect.Y - ParentTop
            Dim ClientOfNewHeight As Integer = 0
            Dim ClientOfNewWidth As Integer = 0
            If Not (xPosScreen = 0 And yPosScreen = 0) Then
                ' If the host moved but kept its maximized state, the deltas shrink by the move:
                ' with ParentLeft 200, the host now at 250 and LeftDelta 8, LeftDelta becomes -42.
                If ParentFullScreen = (SEAppl.WindowState = SolidEdgeFramework_VALRETIA.SeWindowState.seWindowStateMaximize) Then
                    LeftDelta = LeftDelta - xPosScreen
                    TopDelta = TopDelta - yPosScreen
                Else

                    ' If the maximized state changed, the deltas are rebuilt from the host's new
                    ' position and from xOff and yOff, which SetFormMode recorded under the old
                    ' state.
                    If SEAppl.WindowState = SolidEdgeFramework_VALRETIA.SeWindowState.seWindowStateMaximize Then
                        'Falls bildschirmfüllend: Destop hat Fensterränder, die die Position verfälschen
                        ClientOfNewWidth = xOff
                        ClientOfNewHeight = yOff
                        LeftDelta = 0 - (ApplClientRect.X + ClientOfNewWidth * 2)
                        TopDelta = 0 - (ApplClientRect.Y + ClientOfNewHeight * 2)
                        ParentFullScreen = True
                    Else
                        ClientOfNewWidth = 0 - xOff
                        ClientOfNewHeight = 0 - yOff
                        LeftDelta = 0 - (ApplClientRect.X + xOff)
                        TopDelta = 0 - (ApplClientRect.Y + yOff)
                        ParentFullScreen = False
                    End If
                End If
                ParentLeft = ApplClientRect.X
                ParentTop = ApplClientRect.Y
                ' The form is moved to a point one pixel right of the target and then to the
                ' target, so the final assignment always differs from the one before it.
                Dim NewLocation As New Point(ThisForm.Left + LeftDelta + xPosScreen + ClientOfNewWidth + 1, ThisForm.Top + TopDelta + yPosScreen + ClientOfNewHeight)
                ThisForm.Location = NewLocation
                NewLocation.X = NewLocation.X - 1
                ThisForm.Location = NewLocation
                FrmLeft = ThisForm.Left + LeftDelta
                FrmTop = ThisForm.Top + TopDelta

            Else
                FrmLeft = ThisForm.Left + LeftDelta
                FrmTop = ThisForm.Top + TopDelta
            End If
        Else
            FrmLeft = ThisForm.Left
            FrmTop = ThisForm.Top
        End If
    End Sub
    Public Shared Function GetWindowRectangle(WinHandle As Integer) As Rectangle
        Dim rc As RECT
        Dim WinPosSize As Integer = GetWindowRect(WinHandle, rc)
        ' A failed GetWindowRect gives Nothing, which for the Rectangle structure is an empty
        ' rectangle at 0,0, so callers read the position as 0,0.
        If WinPosSize = 0 Then
            Return Nothing
        End If

        Return New Rectangle(rc.Left, rc.Top, rc.Right - rc.Left, rc.Bottom - rc.Top)

    End Function
    Private Shared Function GetFormScreenPosition(ByRef xPos As Integer, ByRef yPos As Integer, FormRect As Rectangle) As Boolean
        Dim pt As New Point(xPos, yPos)
        TopDelta = 0
        LeftDelta = 0
        Dim PositionIsOkay As Boolean = False
        For Each scr In Screen.AllScreens
            ' Only the top-left corner is tested, so a form whose corner is on any screen passes
            ' even if most of it lies off screen.
            If scr.WorkingArea.Contains(pt) Then
                PositionIsOkay = True
            End If
        Next
        If Not PositionIsOkay Then
            MoveBackToWorkingArea(xPos, yPos, Screen.PrimaryScreen.WorkingArea, FormRect.Width, FormRect.Height)
            Return False
        End If
        Return True
    End Function
    Private Shared Sub GetAppPosition(oApp As SolidEdgeFramework_VALRETIA.Application, ByRef xPosScreen As Integer, ByRef yPosScreen As Integer)
        Dim InitialAppWindowPosition As Rectangle = GetWindowRectangle(oApp.hWnd)
        xPosScreen = InitialAppWindowPosition.Left
        yPosScreen = InitialAppWindowPosition.Top
    End Sub

    Private Shared Function GetFormAppPosition(ByRef oApp As SolidEdgeFramework_VALRETIA.Application, FormRect As Rectangle, ByRef xInAppWindow As Integer, ByRef yInAppWindow As Integer) As Boolean
        Dim PositionIsOkay As Boolean = False

        ' A minimized host returns False and leaves the coordinates untouched, as does any state
        ' other than normal or maximized.
        If oApp.WindowState = SolidEdgeFramework_VALRETIA.SeWindowState.seWindowStateMinimize Then
            Return PositionIsOkay
        End If
        Dim appRectInScreenCoords As Rectangle = GetWindowRectangle(oApp.hWnd)

        ' For a normal host, coordinates are relative to the host window's top-left. With the host
        ' at 200,100 and 800 wide, a stored x of 900 gives screen x 1100, which lies outside, so a
        ' 300-wide form is pulled back to 700 and stored as 500.
        If oApp.WindowState = SolidEdgeFramework_VALRETIA.SeWindowState.seWindowStateNormal Then

            PositionIsOkay = True
            Dim pt As New Point(xInAppWindow + appRectInScreenCoords.Left, yInAppWindow + appRectInScreenCoords.Top)
            If Not appRectInScreenCoords.Contains(pt) Then
                'This is getting dragged by the titlebar only, so make sure it's
                'completely within the appRect.
                MoveBackToWorkingArea(pt.X, pt.Y, appRectInScreenCoords, FormRect.Width, FormRect.Height)
            End If
            xInAppWindow = pt.X - appRectInScreenCoords.Left
            yInAppWindow = pt.Y - appRectInScreenCoords.Top

        ElseIf oApp.WindowState = SolidEdgeFramework_VALRETIA.SeWindowState.seWindowStateMaximize Then

            PositionIsOkay = True
            ' A maximized host is checked against the working area of the screen holding the host
            ' window's centre, not against the host rectangle itself.
            Dim ScreenRect As Rectangle = GetScreenRectangleFromPoint(New Point(appRectInScreenCoords.Left + appRectInScreenCoords.Width \ 2, appRectInScreenCoords.Y + appRectInScreenCoords.Height \ 2))

            Dim DTop As Integer = (appRectInScreenCoords.Top - ScreenRect.Top)
            Dim DLeft As Integer = (appRectInScreenCoords.Left - ScreenRect.Left)

            Dim pt As New Point(xInAppWindow + appRectInScreenCoords.Left, yInAppWindow + appRectInScreenCoords.Top)
            If Not ScreenRect.Contains(pt) Then
                'This is getting dragged by the titlebar only, so make sure it's
                'completely within the appRect.
                MoveBackToWorkingArea(pt.X, pt.Y, ScreenRect, FormRect.Width, FormRect.Height)
            End If
            xInAppWindow = pt.X - appRectInScreenCoords.Left
            yInAppWindow = pt.Y - appRectInScreenCoords.Top

        End If
        Return PositionIsOkay

    End Function
    Private Shared Sub MoveBackToWorkingArea(ByRef xPos As Integer, ByRef yPos As Integer,
                                             workingArea As Rectangle,
                                             formWidth As Integer,
                                             formHeight As Integer)
        ' A point beyond the right edge is moved so the form's right edge meets the area's right
        ' edge, and then a point left of the area snaps to its left edge. Because the left check
        ' runs second, it wins when the form is wider than the area. Points inside the area stay
        ' put even if the form overhangs.
        If (xPos > workingArea.Left + workingArea.Width) Then
            xPos = (workingArea.Left + workingArea.Width - formWidth)
        End If
        If (xPos < workingArea.Left) Then
            xPos = workingArea.Left
        End If

        If (yPos > workingArea.Top + workingArea.Height) Then
            yPos = (workingArea.Top + workingArea.Height - formHeight)
        End If
        If (yPos < workingArea.Top) Then
            yPos = workingArea.Top
        End If
    End Sub

    ''' <summary>
    ''' Returns the first screen whose working area contains the point, falling back to the primary
    ''' screen's working area.
    ''' </summary>
    Private Shared Function GetScreenRectangleFromPoint(pt As Point) As Rectangle
        Dim scrRect As Rectangle
        For Each scr In Screen.AllScreens
            If scr.WorkingArea.Contains(pt) Then
                scrRect = scr.WorkingArea
                Return scrRect
            End If
        Next

        scrRect = Screen.PrimaryScreen.WorkingArea
        Return scrRect
    End Function
End Class
