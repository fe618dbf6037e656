' Builds 2D bounding areas from Solid Edge draft objects and classifies how a second area sits
' against one of its edges. The constructors and AddSE* methods read each object's extents through
' its Range, GetOrigin or GetKeyPoint call and feed corner points to the base AddPoint.
' IsHorizontalNear and IsVerticalNear choose an inside or outside rule from UseAreaInside and
' return the nearest edge relation with a signed distance. Those checks temporarily set the shared
' GeometryBase.CompTolerance and leave it at 0 when they return. COM items taken from collections
' are released one by one as they are used.
Imports SDP = SolidEdgeFramework_VALRETIA
Imports SDF = SolidEdgeFrameworkSupport_VALRETIA
Imports SDD = SolidEdgeDraft_VALRETIA
Imports VALRETIA.Framework
Imports VALRETIA.Framework.Geometry
Namespace Geometry
Public Class SE_2dArea
    Inherits Area2D
    '
    Public Enum HorizontalNear
        NotNear
        Overlap
        Below
        BottomNear
        TopNear
        Above
    End Enum
    '
    Public Enum VerticalNear
        NotNear
        Overlap
        Left
        LeftNear
        RightNear
        Right
    End Enum
    '
    Public Sub New()
        MyBase.New()
    End Sub
    '
    Public Sub New(ByVal a As Area2D)
        MyBase.New(a)
    End Sub
    '
    Public Sub New(ByVal xmin As Double, ByVal ymin As Double, ByVal xmax As Double, ByVal ymax As Double)
        MyBase.New(xmin, ymin, xmax, ymax)
    End Sub
    '
    Public Sub New(ByVal BOcc As SDD.BlockOccurrence)
        ' VB runs the parameterless base constructor before this line, so a null or failing source
        ' leaves the area as that constructor made it, with no points added.
        If BOcc Is Nothing Then Return
        Dim x1, y1, x2, y2 As Double
        Try
            ' Range returns two opposite corners, and both go to AddPoint. Any COM failure is
            ' caught silently, leaving the area with whatever points were added before it.
            BOcc.Range(x1, y1, x2, y2)
            Me.AddPoint(x1, y1)
            Me.AddPoint(x2, y2)
        Catch ex As Exception
        End Try
    End Sub
    '
    Public Sub New(ByVal TBox As SDF.TextBox)
        If TBox Is Nothing Then Return
        Dim x, y, z As Double
        Try
            TBox.GetOrigin(x, y, z)
            ' The origin is treated as the top-left corner, so the box extends right by Width and
            ' down by Height. For example, origin (10,20), width 5 and height 2 give the corners
            ' (10,20) and (15,18).
            Me.AddPoint(x, y)
            Me.AddPoint(x + TBox.Width, y - TBox.Height)
        Catch ex As Exception
        End Try
    End Sub
    '
    Public Sub New(ByVal Bln As SDF.Balloon)

        If Bln Is Nothing Then Return
        Dim x, y, z As Double
        Dim kt As SDP.KeyPointType
        Dim i As Integer
        Try
            ' Key point 0 is taken as the balloon centre. The box is built symmetrically around
            ' it, with half-sizes that scale with the style height.
            Bln.GetKeyPoint(0, x, y, z, kt, i)
            Dim dy As Double
            dy = Bln.Style.Height
            Dim MinH, MinV As Double
            ' For example, a style height of 4 and a VerticalBoxGap of 0.25 give MinV = 2 + 1 = 3.
            ' A callout text width of 10 and a TextClearanceGap of 0.5 give MinH = 5 + 2 = 7, so
            ' the box is (x-7,y-3) to (x+7,y+3).
            MinV = dy / 2.0# + dy * Bln.Style.VerticalBoxGap
            MinH = Bln.CalloutTextWidth / 2.0# + dy * Bln.Style.TextClearanceGap
            Me.AddPoint(x - MinH, y - MinV)
            Me.AddPoint(x + MinH, y + MinV)
        Catch ex As Exception
        End Try
    End Sub

    '
    Public Sub New(ByVal Line As SDF.Line2d)
        If Line Is Nothing Then Return
        Dim x1, y1, x2, y2 As Double
        Try
            Line.Range(x1, y1, x2, y2)
            Me.AddPoint(x1, y1)
            Me.AddPoint(x2, y2)
        Catch ex As Exception
        End Try
    End Sub
    '
    Public Property GroupIndex As Integer = -1
    ''' <summary>
    ''' GroupIndex and BlockOccIndex default to -1, and nothing in this class assigns or reads them.
    ''' </summary>
    Public Property BlockOccIndex As Integer = -1
    ''' <summary>
    ''' When True, the near checks use the base IsAreaInside test and compare only matching edges.
    ''' When False, they use IsAreaOutside and the fuller edge classification.
    ''' </summary>
    Public Property UseAreaInside As Boolean = False
    ''' <summary>
    ''' ClearanceTolerance is the largest edge gap counted as near. OverlapTolerance is set as the
    ''' shared comparison tolerance only for the base inside or outside test.
    ''' </summary>
    Public Property ClearanceTolerance As Double = 0.001
    Public Property OverlapTolerance As Double = 0.001
    '
    Public Sub AddSELine2D(ByVal line As SDF.Line2d)

        Dim x1, y1, x2, y2 As Double
        Try
            ' Unlike the constructor, this method does not check for a null line. The resulting
            ' exception is swallowed, so the area stays unchanged.
            line.Range(x1, y1, x2, y2)
            Me.AddPoint(x1, y1)
            Me.AddPoint(x2, y2)
        Catch ex As Exception
        End Try
    End Sub
    '
    Public Sub AddSELines2D(ByVal lines As SDF.Lines2d)
        Dim line As SDF.Line2d = Nothing
        Try
            ' COM collections here are indexed from 1 to Count. Each item is released right after
            ' its extents are added, so proxies do not build up over large drawings.
            For i As Integer = 1 To lines.Count
                line = lines.Item(i)
                Me.AddSELine2D(line)
                ReleaseCOM((line))
            Next
        Catch ex As Exception
            ' If an item fails, the loop stops, the current item is released, and any items not
            ' yet visited are skipped.
            ReleaseCOM(line)
        End Try
    End Sub
    '
    Public Sub AddSECircle2D(ByVal circle As SDF.Circle2d)
        Dim x1, y1, x2, y2 As Double
        ' There is no Try here, so a failing Range call reaches the caller. AddSECircles2D catches
        ' it and ends its loop.
        circle.Range(x1, y1, x2, y2)
        Me.AddPoint(x1, y1)
        Me.AddPoint(x2, y2)
    End Sub
    '
    Public Sub AddSECircles2D(ByVal circles As SDF.Circles2d)
        Dim cir As SDF.Circle2d = Nothing
        Try
            For i As Integer = 1 To circles.Count()
                cir = circles.Item(i)
                Me.AddSECircle2D(cir)
                ReleaseCOM((cir))
            Next
        Catch ex As Exception
            ReleaseCOM(cir)
        End Try
    End Sub
    '
    Public Sub AddSEArc2D(ByVal arc As SDF.Arc2d)
        Dim x1, y1, x2, y2 As Double
        ' Same as the circle case: the arc's Range corners are added, and exceptions propagate to
        ' the caller.
        arc.Range(x1, y1, x2, y2)
        Me.AddPoint(x1, y1)
        Me.AddPoint(x2, y2)
    End Sub
    '
    Public Sub AddSEArcs2D(ByVal arcs As SDF.Arcs2d)
        Dim arc As SDF.Arc2d = Nothing
        Try
            For i As Integer = 1 To arcs.Count
                arc = arcs.Item(i)
                Me.AddSEArc2D(arc)
                ReleaseCOM((arc))
            Next
        Catch ex As Exception
            ReleaseCOM(arc)
        End Try
    End Sub


    ''' <summary>
    ''' Returns True only when a is classified against a horizontal edge of this area. DistY and
    ''' Near are always overwritten, even when the result is False.
    ''' </summary>
    Public Function IsHorizontalNear(ByVal a As SE_2dArea, ByRef DistY As Double, ByRef Near As HorizontalNear) As Boolean
        If Me.UseAreaInside Then
            Return Me.IsHorizontalNearInside(a, Me.ClearanceTolerance, Me.OverlapTolerance, DistY, Near)
        Else
            Return Me.IsHorizontalNearOutside(a, Me.ClearanceTolerance, Me.OverlapTolerance, DistY, Near)
        End If
    End Function
    '
    Public Function IsVerticalNear(ByVal a As SE_2dArea, ByRef DistX As Double, ByRef Near As VerticalNear) As Boolean
        If Me.UseAreaInside Then
            Return Me.IsVerticalNearInside(a, Me.ClearanceTolerance, Me.OverlapTolerance, DistX, Near)
        Else
            Return Me.IsVerticalNearOutside(a, Me.ClearanceTolerance, Me.OverlapTolerance, DistX, Near)
        End If
    End Function
    '
    Private Function IsHorizontalNearOutside(ByVal a As SE_2dArea, ByVal ClearanceTolerance As Double, _
                                     ByVal OverlapTolerance As Double, _
                                     ByRef DistY As Double, _
                                     ByRef Near As HorizontalNear) As Boolean
        '
        DistY = 0.0#
        ' The outputs are reset first, so every path that does not assign them reports NotNear
        ' with distance 0.
        Near = HorizontalNear.NotNear
        '
        GeometryBase.CompTolerance = OverlapTolerance
        Dim res As Boolean
        ' CompTolerance is shared and static, so the overlap tolerance affects only this base
        ' test. Both branches set it back to 0, and the interval tests that follow compare
        ' exactly.
        If MyBase.IsAreaOutside(a) = True Then
            GeometryBase.CompTolerance = 0.0#
            '
            If ClearanceTolerance > MyBase.Height / 3.0# Then
                Near = HorizontalNear.NotNear
            Else
                If a.Height < MyBase.Height Then
                    'a in this
                    'Is a YMax in y area
                    Dim ymaxin As Boolean = VALRETIA.Framework.Math.MathExt.IsInIntervall(a.YMax, MyBase.YMin, MyBase.YMax, GeometryBase.CompTolerance)
                    'Is a YMin in y area
                    Dim yminin As Boolean = VALRETIA.Framework.Math.MathExt.IsInIntervall(a.YMin, MyBase.YMin, MyBase.YMax, GeometryBase.CompTolerance)
                    ' When both ends of a lie within this area's Y range, the nearer edge is
                    ' chosen with no clearance check. For example, with this spanning 0..10 and a
                    ' spanning 2..5, DistMin is 2 and DistMax is 5, giving BottomNear with DistY
                    ' 2.
                    If ymaxin And yminin Then
                        Dim DistMin As Double = a.YMin - MyBase.YMin
                        Dim DistMax As Double = MyBase.YMax - a.YMax
                        If DistMin < DistMax Then
                            'Default
                            Near = HorizontalNear.BottomNear
                            DistY = DistMin
                        Else
                            Near = HorizontalNear.TopNear
                            ' The top distance is negated, so a negative DistY means a is offset
                            ' downward from the top edge, and a positive one means offset upward
                            ' from the bottom edge.
                            DistY = -DistMax
                        End If
                    ElseIf ymaxin Then
                        'a slice this at bottom
                        If System.Math.Abs(a.YMax - MyBase.YMin) < ClearanceTolerance Then
                            ' Only a's top lies inside the range, so a crosses the bottom edge.
                            ' Its top touching that edge counts as Below, which is checked before
                            ' its bottom lining up with the edge.
                            Near = HorizontalNear.Below
                            DistY = a.YMax - MyBase.YMin
                        ElseIf System.Math.Abs(a.YMin - MyBase.YMin) < ClearanceTolerance Then
                            Near = HorizontalNear.BottomNear
                            DistY = a.YMin - MyBase.YMin
                        End If
                    ElseIf yminin Then
                        'a slice this at top
                        If System.Math.Abs(a.YMin - MyBase.YMax) < ClearanceTolerance Then
                            ' This is the mirror case for a crossing the top edge. Above takes
                            ' priority over TopNear.
                            Near = HorizontalNear.Above
                            DistY = a.YMin - MyBase.YMax
                        ElseIf System.Math.Abs(a.YMax - MyBase.YMax) < ClearanceTolerance Then
                            Near = HorizontalNear.TopNear
                            DistY = a.YMax - MyBase.YMax
                        End If
                    Else
                        ' Neither end lies in the range, so a is entirely above or below this
                        ' area. Only gaps between facing edges are tested.
                        If System.Math.Abs(a.YMin - MyBase.YMax) < ClearanceTolerance Then
                            Near = HorizontalNear.Above
                            DistY = a.YMin - MyBase.YMax
                        ElseIf System.Math.Abs(a.YMax - MyBase.YMin) < ClearanceTolerance Then
                            Near = HorizontalNear.Below
                            DistY = a.YMax - MyBase.YMin
                        End If
                    End If
                Else
                    ' When a is at least as tall as this area, the four edge pairs are tested in a
                    ' fixed priority order: Above, Below, TopNear, BottomNear. The first match
                    ' wins.
                    If System.Math.Abs(a.YMin - MyBase.YMax) < ClearanceTolerance Then
                        Near = HorizontalNear.Above
                        DistY = a.YMin - MyBase.YMax
                    ElseIf System.Math.Abs(a.YMax - MyBase.YMin) < ClearanceTolerance Then
                        Near = HorizontalNear.Below
                        DistY = a.YMax - MyBase.YMin
                    ElseIf System.Math.Abs(a.YMax - MyBase.YMax) < ClearanceTolerance Then
                        Near = HorizontalNear.TopNear
                        DistY = a.YMax - MyBase.YMax
                    ElseIf System.Math.Abs(a.YMin - MyBase.YMin) < ClearanceTolerance Then
                        Near = HorizontalNear.BottomNear
                        DistY = a.YMin - MyBase.YMin
                    End If
                End If
            End If
            '
            res = (Near <> HorizontalNear.NotNear)
        Else
            GeometryBase.CompTolerance = 0.0#
            ' Overlap is reported with a False result. Callers must read Near to tell an overlap
            ' apart from an area that is simply not near.
            Near = HorizontalNear.Overlap
            res = False
        End If
        Return res
    End Function
    '
    Private Function IsHorizontalNearInside(ByVal a As SE_2dArea, ByVal ClearanceTolerance As Double, _
                                     ByVal OverlapTolerance As Double, _
                                     ByRef DistY As Double, _
                                     ByRef Near As HorizontalNear) As Boolean
        '
        DistY = 0.0#
        Near = HorizontalNear.NotNear
        '
        GeometryBase.CompTolerance = OverlapTolerance
        Dim res As Boolean
        ' The inside rule needs a to pass the base IsAreaInside test under the overlap tolerance,
        ' then compares only a's bottom with the bottom edge and a's top with the top edge.
        If MyBase.IsAreaInside(a) = True Then
            GeometryBase.CompTolerance = 0.0#
            '
            If ClearanceTolerance > MyBase.Height / 3.0# Then
                Near = HorizontalNear.NotNear
            Else
                ' Bottom is tested first, so when both edges are within clearance, BottomNear
                ' wins.
                If System.Math.Abs(a.YMin - MyBase.YMin) < ClearanceTolerance Then
                    Near = HorizontalNear.BottomNear
                    DistY = a.YMin - MyBase.YMin
                ElseIf System.Math.Abs(a.YMax - MyBase.YMax) < ClearanceTolerance Then
                    Near = HorizontalNear.TopNear
                    DistY = a.YMax - MyBase.YMax
                End If
            End If
            '
            res = (Near <> HorizontalNear.NotNear)
        Else
            GeometryBase.CompTolerance = 0.0#
            ' Failing the inside test is reported as Overlap, the same way the outside variant
            ' reports it.
            Near = HorizontalNear.Overlap
            res = False
        End If
        Return res
    End Function
    '
    Private Function IsVerticalNearOutside(ByVal a As SE_2dArea, ByVal ClearanceTolerance As Double, _
                                   ByVal OverlapTolerance As Double, _
                                   ByRef DistX As Double, _
                                   ByRef Near As VerticalNear) As Boolean
        '
        DistX = 0.0#
        Near = VerticalNear.NotNear
        GeometryBase.CompTolerance = OverlapTolerance
        Dim res As Boolean
        If MyBase.IsAreaOutside(a) = True Then
            '
            GeometryBase.CompTolerance = 0.0#
            '
            If ClearanceTolerance > MyBase.Width / 3.0# Then
                Near = VerticalNear.NotNear
            Else
                If a.Width < MyBase.Width Then
                    'a in this
                    'Is XMax of a in x area
                    Dim xmaxin As Boolean = VALRETIA.Framework.Math.MathExt.IsInIntervall(a.XMax, MyBase.XMin, MyBase.XMax, GeometryBase.CompTolerance)
                    'Is XMin of a in x area
                    Dim xminin As Boolean = VALRETIA.Framework.Math.MathExt.IsInIntervall(a.XMin, MyBase.XMin, MyBase.XMax, GeometryBase.CompTolerance)
                    ' With both X ends of a inside this range, the nearer side wins. For example,
                    ' with this spanning 0..10 and a spanning 6..9, DistMin is 6 and DistMax is 1,
                    ' giving RightNear with DistX -1.
                    If xmaxin And xminin Then
                        Dim DistMin As Double = a.XMin - MyBase.XMin
                        Dim DistMax As Double = MyBase.XMax - a.XMax
                        If DistMin < DistMax Then
                            'Default
                            Near = VerticalNear.LeftNear
                            DistX = DistMin
                        Else
                            Near = VerticalNear.RightNear
                            DistX = -DistMax
                        End If
                    ElseIf xmaxin Then
                        'a slice this at left
                        If System.Math.Abs(a.XMax - MyBase.XMin) < ClearanceTolerance Then
                            Near = VerticalNear.Left
                            DistX = a.XMax - MyBase.XMin
                        ElseIf System.Math.Abs(a.XMin - MyBase.XMin) < ClearanceTolerance Then
                            Near = VerticalNear.LeftNear
                            DistX = a.XMin - MyBase.XMin
                        End If
                    ElseIf xminin Then
                        'a slice this at right
                        If System.Math.Abs(a.XMin - MyBase.XMax) < ClearanceTolerance Then
                            Near = VerticalNear.Right
                            DistX = a.XMin - MyBase.XMax
                        ElseIf System.Math.Abs(a.XMax - MyBase.XMax) < ClearanceTolerance Then
                            Near = VerticalNear.RightNear
                            DistX = a.XMax - MyBase.XMax
                        End If
                    Else
                        ' Here a lies wholly to one side. Right is tested before Left.
                        If System.Math.Abs(a.XMin - MyBase.XMax) < ClearanceTolerance Then
                            Near = VerticalNear.Right
                            DistX = a.XMin - MyBase.XMax
                        ElseIf System.Math.Abs(a.XMax - MyBase.XMin) < ClearanceTolerance Then
                            Near = VerticalNear.Left
                            DistX = a.XMax - MyBase.XMin
                        End If
                    End If
                Else
                    ' Here a is at least as wide as this area. Priority order is Right, Left,
                    ' RightNear, LeftNear.
                    If System.Math.Abs(a.XMin - MyBase.XMax) < ClearanceTolerance Then
                        Near = VerticalNear.Right
                        DistX = a.XMin - MyBase.XMax
                    ElseIf System.Math.Abs(a.XMax - MyBase.XMin) < ClearanceTolerance Then
                        Near = VerticalNear.Left
                        DistX = a.XMax - MyBase.XMin
                    ElseIf System.Math.Abs(a.XMax - MyBase.XMax) < ClearanceTolerance Then
                        Near = VerticalNear.RightNear
                        DistX = a.XMax - MyBase.XMax
                    ElseIf System.Math.Abs(a.XMin - MyBase.XMin) < ClearanceTolerance Then
                        Near = VerticalNear.LeftNear
                        DistX = a.XMin - MyBase.XMin
                    End If
                End If
            End If
            '
            res = (Near <> VerticalNear.NotNear)
        Else
            GeometryBase.CompTolerance = 0.0#
            Near = VerticalNear.Overlap
            res = False
        End If
        Return res
    End Function
    '
    Private Function IsVerticalNearInside(ByVal a As SE_2dArea, ByVal ClearanceTolerance As Double, _
                                        ByVal OverlapTolerance As Double, _
                                        ByRef DistX As Double, _
                                        ByRef Near As VerticalNear) As Boolean
        '
        DistX = 0.0#
        Near = VerticalNear.NotNear
        GeometryBase.CompTolerance = OverlapTolerance
        Dim res As Boolean
        ' The inside variant compares only matching X edges, and the left edge is tested first.
        If MyBase.IsAreaInside(a) = True Then
            '
            GeometryBase.CompTolerance = 0.0#
            '
            If ClearanceTolerance > MyBase.Width / 3.0# Then
                Near = VerticalNear.NotNear
            Else
                If System.Math.Abs(a.XMin - MyBase.XMin) < ClearanceTolerance Then
                    Near = VerticalNear.LeftNear
                    DistX = a.XMin - MyBase.XMin
                ElseIf System.Math.Abs(a.XMax - MyBase.XMax) < ClearanceTolerance Then
                    Near = VerticalNear.RightNear
                    DistX = a.XMax - MyBase.XMax
                End If
            End If
            '
            res = (Near <> VerticalNear.NotNear)
        Else
            GeometryBase.CompTolerance = 0.0#
            Near = VerticalNear.Overlap
            res = False
        End If
        Return res
    End Function
    '
    Private Shared Sub ReleaseCOM(ByVal this As Object)
        ' Marshal.ReleaseComObject throws for objects that are not COM wrappers, so null and
        ' managed objects are skipped.
        If this IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(this) Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(this)
        End If
    End Sub
End Class
End Namespace
