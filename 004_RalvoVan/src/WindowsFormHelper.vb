' Places a Windows Forms form either as a floating top-level window in screen coordinates or
' docked as a child of the application's main window through SetParent. It keeps the form inside a
' visible area in both modes. Shared fields carry state between calls: SetFormMode must run first
' to record the parent's position, the deltas and the offsets. GetCurrentLocation then compares
' the parent's current rectangle with that record to compensate for moves and full-screen
' switches, and reports the position to store. Each native call goes through a wrapper that
' returns 0, False or an empty rectangle when user32 is absent.
Imports SolidEdgeFramework_VALRETIA
Imports System.Runtime.InteropServices


Friend NotInheritable Class WindowsFormHelper

    ''' <summary>
    ''' Fields are filled in the order left, top, right, bottom; Right and Bottom are edges, not
    ''' sizes.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    ''' <summary>
    ''' Sequential layout means the field order and widths must mirror the native structure, because
    ''' moving or resizing one field shifts every field after it.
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


    <System.Runtime.InteropServices.DllImportAttribute("user32.dll", EntryPoint:="GetForegroundWindow", SetLastError:=True)> _
    Private Shared Function GetForegroundWindowNative() As IntPtr
    End Function

    <System.Runtime.InteropServices.DllImportAttribute("user32.dll", EntryPoint:="SetParent", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Shared Function SetParentNative(ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
    End Function

    <System.Runtime.InteropServices.DllImportAttribute("user32.dll", EntryPoint:="GetWindowRect", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function GetWindowRectNative(ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer
    End Function


    <System.Runtime.InteropServices.DllImportAttribute("user32.dll", EntryPoint:="GetWindowInfo", SetLastError:=True)>
    Private Shared Function GetWindowInfoNative(hWnd As System.IntPtr, ByRef pwi As WINDOWINFO) As Boolean
    End Function

    ' The user32 calls exist on Windows only; elsewhere the form stays a top-level window and
    ' window rectangles are empty, so the stored or default position is taken.
    Private Shared Function GetForegroundWindow() As IntPtr
        ' Only the two load failures are caught; any other exception from the native call reaches
        ' the caller.
        Try
            Return GetForegroundWindowNative()
        Catch ex As Exception When TypeOf ex Is EntryPointNotFoundException OrElse TypeOf ex Is DllNotFoundException
            Return IntPtr.Zero
        End Try
    End Function

    ''' <summary>
    ''' Passing 0 as the new parent makes the child a top-level window again.
    ''' </summary>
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

    Private Shared Function GetWindowInfo(hWnd As System.IntPtr, ByRef pwi As WINDOWINFO) As Boolean
        Try
            Return GetWindowInfoNative(hWnd, pwi)
        Catch ex As Exception When TypeOf ex Is EntryPointNotFoundException OrElse TypeOf ex Is DllNotFoundException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Amounts added to the form's Left and Top to produce the position GetCurrentLocation reports.
    ''' GetFormScreenPosition resets them to 0, docked SetFormMode sets them, and they are adjusted
    ''' whenever the parent moves.
    ''' </summary>
    Friend Shared TopDelta As Integer = 0
    Friend Shared LeftDelta As Integer = 0

    ''' <summary>
    ''' Screen position of the application window at the last measurement; GetCurrentLocation
    ''' compares against it to detect a move.
    ''' </summary>
    Friend Shared ParentTop As Integer = 0
    Friend Shared ParentLeft As Integer = 0

    ''' <summary>
    ''' Fallback position used when a docked position resolves to (0,0). The shown code only reads
    ''' these values.
    ''' </summary>
    Friend Shared DefaultTopOffset As Integer = 0
    Friend Shared DefaultLeftOffset As Integer = 0
    ''' <summary>
    ''' Set True by floating SetFormMode and False by docked SetFormMode.
    ''' </summary>
    Friend Shared UseScreenCoordinates As Boolean

    ''' <summary>
    ''' Floating mode sets these to 0; docked mode sets them to minus the delta minus the app's left
    ''' or top. GetCurrentLocation uses them only when the parent's full-screen state flips.
    ''' </summary>
    Private Shared xOff As Integer
    Private Shared yOff As Integer
    Private Shared ParentFullScreen As Boolean

    ''' <summary>
    ''' Off Windows the foreground handle is IntPtr.Zero, so this is True only if the application
    ''' handle is also zero.
    ''' </summary>
    Public Shared Function IsActiveWindow(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application) As Boolean

        Dim hWnd As IntPtr = WindowsFormHelper.GetForegroundWindow
        If SEAppl.hWnd = hWnd Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Change True means a shown form is switching modes, so its current Left/Top are captured into
    ''' FrmLeft/FrmTop first. Change False treats FrmLeft/FrmTop as stored input. In both cases the
    ''' ByRef pair ends holding the placed location.
    ''' </summary>
    Public Shared Sub SetFormMode(ByRef ThisForm As Form, ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal Change As Boolean, ByVal FrmFloating As Boolean, ByRef FrmLeft As Integer, ByRef FrmTop As Integer)

        Dim appW As Integer, appH As Integer

        If FrmFloating Then
            ' we need to know the current screen location to move back the form in visible area
            If Change Then
                ' Read before detaching, while the coordinates still belong to the previous frame.
                FrmLeft = ThisForm.Left
                FrmTop = ThisForm.Top
                SetParent(ThisForm.Handle.ToInt32, 0)
            End If

            ' from now on we will use only screen coordinates
            WindowsFormHelper.UseScreenCoordinates = True

            Dim FormRect As Rectangle

            ' get windows information
            FormRect = GetWindowRectangle(ThisForm.Handle.ToInt32)

            ' Keeps the position when its top-left corner lies on any screen; otherwise clamps it
            ' into the primary working area. Either way the deltas are zeroed.
            WindowsFormHelper.GetFormScreenPosition(FrmLeft, FrmTop, FormRect)
            ThisForm.Location = New System.Drawing.Point(FrmLeft, FrmTop)

            ' for calculation to work we set to 0
            xOff = 0
            yOff = 0
        Else
            If SEAppl IsNot Nothing Then
                ' appW and appH receive the application window's screen left and top, not its
                ' width and height.
                WindowsFormHelper.GetAppPosition(SEAppl, appW, appH)

                ' GetCurrentLocation compares against this state 2 flag to see whether the
                ' full-screen state changed.
                ParentFullScreen = SEAppl.WindowState = 2

                If Change Then
                    ' save the last known location
                    FrmLeft = ThisForm.Left
                    FrmTop = ThisForm.Top
                End If
                ' no need for screen coordinates
                WindowsFormHelper.UseScreenCoordinates = False
                ' After reparenting, Location is read relative to the application window, which is
                ' why the position was captured above.
                SetParent(ThisForm.Handle.ToInt32, SEAppl.hWnd)

                ' get windows information
                Dim FormRect As Rectangle = WindowsFormHelper.GetWindowRectangle(ThisForm.Handle.ToInt32)
                ' get current location
                If Change = False Then
                    ' The stored pair is taken as an offset inside the application window and
                    ' pulled back if it lies outside. With state 1, which the code treats as
                    ' minimized, it is left unchanged.
                    WindowsFormHelper.GetFormAppPosition(SEAppl, FormRect, FrmLeft, FrmTop)
                    ' when ok FrmLeft and FrmTop are same as LeftDelta and Top Delta calculated
                    ' and if no other others values are returned => we return the default one
                    If FrmLeft = 0 And FrmTop = 0 Then
                        FrmLeft = WindowsFormHelper.DefaultLeftOffset
                        FrmTop = WindowsFormHelper.DefaultTopOffset
                    End If
                End If
                ThisForm.Location = New System.Drawing.Point(FrmLeft, FrmTop)

                ' calculate delta
                LeftDelta = 0 - (ThisForm.Left - FrmLeft)
                TopDelta = 0 - (ThisForm.Top - FrmTop)

                ' for calculation to work we need these values
                xOff = (0 - LeftDelta) - appW
                yOff = (0 - TopDelta) - appH
                ParentLeft = appW
                ParentTop = appH

                ' if dialog was created after a hide
                If Change Then
                    ' reverse calculation to avoid any offset
                    Dim newTop As Integer = FrmTop + TopDelta
                    Dim newLeft As Integer = FrmLeft + LeftDelta

                    WindowsFormHelper.GetFormAppPosition(SEAppl, FormRect, newLeft, newTop)

                    ' invalid values
                    If newLeft = 0 And newTop = 0 Then
                        ' set the default ones
                        newLeft = WindowsFormHelper.DefaultLeftOffset
                        newTop = WindowsFormHelper.DefaultTopOffset
                    End If
                    ThisForm.Location = New System.Drawing.Point(newLeft, newTop)
                    FrmLeft = ThisForm.Left
                    FrmTop = ThisForm.Top
                End If
            End If
        End If

    End Sub


    Public Shared Sub RemoveFormFromParent(ByRef ThisForm As Form)
        If ThisForm IsNot Nothing Then
            SetParent(ThisForm.Handle.ToInt32, 0)
        End If
    End Sub

    Public Shared Sub GetCurrentLocation(ByVal ThisForm As Form, ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal FrmFloating As Boolean, ByRef FrmLeft As Integer, ByRef FrmTop As Integer)

        If FrmFloating Then
            ' screen coordinates
            FrmLeft = ThisForm.Left
            FrmTop = ThisForm.Top
        Else
            ' get app position
            Dim AppRect As Rectangle = GetWindowRectangle(SEAppl.hWnd)

            ' Movement of the application since it was last measured; for example, ParentLeft 200
            ' with the window now at 250 gives xPos 50.
            Dim xPos As Integer = AppRect.X - WindowsFormHelper.ParentLeft
            Dim yPos As Integer = AppRect.Y - WindowsFormHelper.ParentTop
            Dim DeltaX As Integer = 0
            Dim DeltaY As Integer = 0
            ' With no movement the deltas stay as they are and only the position is reported.
            If (xPos = 0) And (yPos = 0) Then

            Else
                ' Same full-screen state: the move is subtracted. Continuing the example,
                ' LeftDelta 0 becomes -50, NewLoc.X becomes Left-50+50+0+1, then Left, and FrmLeft
                ' reports Left-50.
                If WindowsFormHelper.ParentFullScreen = (SEAppl.WindowState = 2) Then
                    WindowsFormHelper.LeftDelta = WindowsFormHelper.LeftDelta - xPos
                    WindowsFormHelper.TopDelta = WindowsFormHelper.TopDelta - yPos
                Else
                    ' Entering state 2 rebuilds the deltas from the new application left plus xOff
                    ' twice. Leaving it uses the left plus xOff once, with DeltaX equal to -xOff.
                    If SEAppl.WindowState = 2 Then
                        ' start full screen
                        DeltaX = WindowsFormHelper.xOff
                        DeltaY = WindowsFormHelper.yOff

                        WindowsFormHelper.LeftDelta = 0 - (AppRect.Left + DeltaX + DeltaX)
                        WindowsFormHelper.TopDelta = 0 - (AppRect.Top + DeltaY + DeltaY)
                        WindowsFormHelper.ParentFullScreen = True
                    Else
                        DeltaX = 0 - WindowsFormHelper.xOff
                        DeltaY = 0 - WindowsFormHelper.yOff
                        WindowsFormHelper.LeftDelta = 0 - (AppRect.Left + WindowsFormHelper.xOff)
                        WindowsFormHelper.TopDelta = 0 - (AppRect.Top + WindowsFormHelper.yOff)
                        WindowsFormHelper.ParentFullScreen = False
                    End If
                End If
                ' Stores the new parent position so the next call measures its movement from here.
                WindowsFormHelper.ParentLeft = AppRect.Left
                WindowsFormHelper.ParentTop = AppRect.Top
                ' The form is moved one pixel right and then back, so its location is set twice
                ' and the final X does not include the +1.
                Dim NewLoc As Point = New Point(ThisForm.Left + WindowsFormHelper.LeftDelta + xPos + DeltaX + 1, ThisForm.Top + WindowsFormHelper.TopDelta + yPos + DeltaY)
                ThisForm.Location = NewLoc
                ' reset the canvas portion
                NewLoc.X -= 1
                ThisForm.Location = NewLoc
            End If

            FrmLeft = ThisForm.Left + WindowsFormHelper.LeftDelta
            FrmTop = ThisForm.Top + WindowsFormHelper.TopDelta
        End If
    End Sub

    ''' <summary>
    ''' Works for any handle, including the application's window. Right/bottom edges become
    ''' width/height, so a RECT of (10,20,310,220) gives Rectangle(10,20,300,200). A failed call
    ''' returns an empty rectangle.
    ''' </summary>
    Public Shared Function GetWindowRectangle(ByVal WinHandle As Integer) As Rectangle

        Dim PositionResult As Integer
        Dim PWinRect As New RECT
        Dim myWndInfo As New WINDOWINFO

        ' Return current window dimensions
        GetWindowInfo(WinHandle, myWndInfo)

        ' get active windows handle
        GetForegroundWindow()

        PositionResult = GetWindowRect(WinHandle, PWinRect)

        If PositionResult = 0 Then
            Return New Rectangle
        Else
            Return New Rectangle(PWinRect.Left, PWinRect.Top, PWinRect.Right - PWinRect.Left, PWinRect.Bottom - PWinRect.Top)
        End If

    End Function

    ''' <summary>
    ''' Only the top-left point is tested, so a form may still overhang a screen edge.
    ''' </summary>
    Private Shared Function GetFormScreenPosition(ByRef xPos As Integer, ByRef yPos As Integer, ByVal FormRect As Rectangle) As Boolean

        ' returns false if the form must be moved to working area
        ' returns true if no changes are made
        ' xPos and yPos are the current position, updated only if false
        ' we consider that MultiMonitor is present
        ' this function dosnt take in consideration the case when the Windows have all the titlebar off screen
        ' and we can't grab and move it back

        Dim TopPoint As Point = New Point(xPos, yPos)
        TopDelta = 0
        LeftDelta = 0
        Dim OnScreen As Boolean = False
        For Each scr As Screen In Screen.AllScreens
            If scr.WorkingArea.Contains(TopPoint) Then
                OnScreen = True
            End If
        Next
        If Not OnScreen Then
            WindowsFormHelper.MoveBackToWorkingArea(xPos, yPos, Screen.PrimaryScreen.WorkingArea, FormRect.Width, FormRect.Height)
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Returns the application window's top-left corner in screen coordinates.
    ''' </summary>
    Private Shared Sub GetAppPosition(ByVal oApp As SolidEdgeFramework_VALRETIA.Application, _
                ByRef xPosScreen As Integer, ByRef yPosScreen As Integer)

        Dim wndInfo As Rectangle = WindowsFormHelper.GetWindowRectangle(oApp.hWnd)
        xPosScreen = wndInfo.Left
        yPosScreen = wndInfo.Top

    End Sub

    ''' <summary>
    ''' Returns True only for states 0 and 2. The offset is turned into a screen point by adding the
    ''' application's left/top, clamped, and turned back.
    ''' </summary>
    Private Shared Function GetFormAppPosition(ByRef oApp As SolidEdgeFramework_VALRETIA.Application, _
                ByVal FormRect As Rectangle, _
                ByRef xInAppWindow As Integer, ByRef yInAppWindow As Integer) As Boolean

        Dim ScreenPoint As New Point
        Dim WinInfos As Rectangle
        Dim xPosScreen As Integer, yPosScreen As Integer

        GetFormAppPosition = False

        ' if window is minimized we can't do anything
        Select Case oApp.WindowState
            Case 1

            Case 0
                GetFormAppPosition = True
                WinInfos = WindowsFormHelper.GetWindowRectangle(oApp.hWnd)

                ' With an application rectangle at (100,100) and size 800x600, an offset of
                ' (900,50) gives (1000,150). That point is outside, so x is clamped to 900 minus
                ' the form width and converted back.
                ScreenPoint = New Point(xInAppWindow + WinInfos.Left, yInAppWindow + WinInfos.Top)
                If Not WinInfos.Contains(ScreenPoint) Then
                    xPosScreen = ScreenPoint.X : yPosScreen = ScreenPoint.Y
                    Call WindowsFormHelper.MoveBackToWorkingArea(xPosScreen, yPosScreen, WinInfos, FormRect.Width, FormRect.Height)
                    ScreenPoint.Y = yPosScreen : ScreenPoint.X = xPosScreen
                End If

                xInAppWindow = ScreenPoint.X - WinInfos.Left
                yInAppWindow = ScreenPoint.Y - WinInfos.Top

            Case 2
                GetFormAppPosition = True
                ' make a point in the desktop from the given window position
                WinInfos = WindowsFormHelper.GetWindowRectangle(oApp.hWnd)
                ' the given app rect coordinates are relative to the desktop,
                ' but multi screens could have negative coordinates
                ' so we get the current screen
                Dim ScreenRect As Rectangle = GetScreenRectangleFromPoint(New Point(WinInfos.Left + WinInfos.Width \ 2, WinInfos.Y + WinInfos.Height \ 2))
                ScreenPoint = New Point(xInAppWindow + WinInfos.Left, yInAppWindow + WinInfos.Top)
                If Not ScreenRect.Contains(ScreenPoint) Then
                    xPosScreen = ScreenPoint.X : yPosScreen = ScreenPoint.Y
                    Call WindowsFormHelper.MoveBackToWorkingArea(xPosScreen, yPosScreen, ScreenRect, FormRect.Width, FormRect.Height)
                    ScreenPoint.Y = yPosScreen : ScreenPoint.X = xPosScreen
                End If
                xInAppWindow = ScreenPoint.X - WinInfos.Left
                yInAppWindow = ScreenPoint.Y - WinInfos.Top
        End Select


    End Function
    ''' <summary>
    ''' The right edge is checked before the left edge so the left edge wins for a form wider than
    ''' the area. For example, area 0..1920 with xPos 2000 gives 1520 for a 400-wide form, but a
    ''' 2500-wide form gives -580 and then 0.
    ''' </summary>
    Private Shared Sub MoveBackToWorkingArea(ByRef xPos As Integer, ByRef yPos As Integer, ByVal workingArea As Rectangle, ByVal formWidth As Integer, ByVal formHeight As Integer)

        If xPos > workingArea.Left + workingArea.Width Then
            xPos = workingArea.Left + workingArea.Width - formWidth
        End If
        If xPos < workingArea.Left Then
            xPos = workingArea.Left
        End If
        If yPos > workingArea.Top + workingArea.Height Then
            yPos = workingArea.Top + workingArea.Height - formHeight
        End If
        If yPos < workingArea.Top Then
            yPos = workingArea.Top
        End If
    End Sub
    ''' <summary>
    ''' Returns the first screen in AllScreens order whose working area contains the point.
    ''' </summary>
    Private Shared Function GetScreenRectangleFromPoint(ByVal pt As Point) As Rectangle
        For Each scr As Screen In Screen.AllScreens
            If scr.WorkingArea.Contains(pt) Then
                Return scr.WorkingArea
            End If
        Next
        Return Screen.PrimaryScreen.WorkingArea
    End Function

End Class
