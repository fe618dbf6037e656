' Clamps a form's stored position and size, passed by reference, to the bounding rectangle around
' all screens' working areas, and returns whether any of the four values was changed.
Imports System.Windows.Forms

Friend NotInheritable Class WindowsForms

    Friend Shared Function _
    CorrectWindowPositions(ByVal TheForm As Form, _
                           ByRef Top As Integer, _
                           ByRef Left As Integer, _
                           ByRef Width As Integer, _
                           ByRef Height As Integer) As Boolean

        Dim s = My.Computer.Screen
        Dim minLeft          As Integer = 0
        Dim maxRight         As Integer = 1
        Dim minTop           As Integer = 0
        Dim maxBottom        As Integer = 1
        Dim indexFirstScreen As Integer = 0
        Dim lastScreenIndex  As Integer = (Screen.AllScreens.Count - 1)

        ' The result starts false and each adjustment below sets it true, so it reports whether
        ' anything was altered.
        CorrectWindowPositions = False

        Dim cnt As Integer = 0
        For Each sc As Screen In Screen.AllScreens
            ' The first screen seeds the bounds and later screens only widen them; for example,
            ' working areas spanning 0 to 1920 and 1920 to 3840 give minLeft 0 and maxRight 3840.
            If cnt = indexFirstScreen Then
                'initially set min and max values
                'equal to first screen working area
                minLeft = sc.WorkingArea.Left
                maxRight = sc.WorkingArea.Right
                minTop = sc.WorkingArea.Top
                maxBottom = sc.WorkingArea.Bottom
            Else
                'extend min and max values to include this screen
                If minLeft > sc.WorkingArea.Left Then minLeft = sc.WorkingArea.Left
                If maxRight < sc.WorkingArea.Right Then maxRight = sc.WorkingArea.Right
                If minTop > sc.WorkingArea.Top Then minTop = sc.WorkingArea.Top
                If maxBottom < sc.WorkingArea.Bottom Then maxBottom = sc.WorkingArea.Bottom
            End If
            cnt += 1
        Next

        ' An oversized dimension becomes 50 pixels less than the combined extent; for example, a
        ' height of 1200 against bounds of 0 to 1040 becomes 990.
        If Height > (maxBottom - minTop) Then
            Height = (maxBottom - minTop) - 50
            CorrectWindowPositions = True
        End If
        If Width > (maxRight - minLeft) Then
            Width = (maxRight - minLeft) - 50
            CorrectWindowPositions = True
        End If

        ' The corner is kept between the minimum and 50 pixels short of the far edge; the window's
        ' size is not used here, so its far side can still extend past the bounds.
        If Top < minTop Then
            Top = minTop
            CorrectWindowPositions = True
        ElseIf Top > maxBottom - 50 Then
            Top = maxBottom - 50
            CorrectWindowPositions = True
        End If
        If Left < minLeft Then
            Left = minLeft
            CorrectWindowPositions = True
        ElseIf Left > maxRight - 50 Then
            Left = maxRight - 50
            CorrectWindowPositions = True
        End If

    End Function
End Class
