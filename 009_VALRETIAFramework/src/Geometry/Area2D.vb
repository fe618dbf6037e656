Option Explicit On
Imports VALRETIA.Framework.Math

Namespace Geometry
    ''' <summary>
    ''' Area, also used for bounding box calculations for 2D objects like Get and Set Areas  
    ''' </summary>
    Public Class Area2D
        Inherits GeometryBase

#Region "Private areas"
        ''' <summary>
        ''' Flagged TRUE if area has been initiated (minimum and maximum point (XMin,XMax...) are valid)
        ''' </summary>
        Private _areadefined As Boolean = False
        ''' <summary>
        ''' The X lower range of the area 
        ''' </summary>
        Private _XMin As Double
        ''' <summary>
        ''' The X higher range of the area
        ''' </summary>
        Private _XMax As Double
        ''' <summary>
        ''' The Y lower range of the area
        ''' </summary>
        Private _YMin As Double
        ''' <summary>
        ''' The Y higher range of the area
        ''' </summary>
        Private _YMax As Double
#End Region

#Region "Constructors"
        Public Sub New()
            ' default creator
        End Sub
        ''' <summary>
        ''' Creates a clone of an area
        ''' </summary>
        ''' <param name="Area">The source area</param>
        Public Sub New(ByVal Area As Area2D)
            _XMin = Area.XMin
            _XMax = Area.XMax
            _YMin = Area.YMin
            _YMax = Area.YMax
            _areadefined = Area._areadefined
        End Sub
        ''' <summary>
        ''' Creates an area from the max and min x and y from two points
        ''' </summary>
        ''' <param name="P1">Point #1</param>
        ''' <param name="P2">Point #2</param>
        Public Sub New(ByVal P1 As Point2D, ByVal P2 As Point2D)
            _XMin = System.Math.Min(P1.x, P2.x)
            _XMax = System.Math.Max(P1.x, P2.x)
            _YMin = System.Math.Min(P1.y, P2.y)
            _YMax = System.Math.Max(P1.y, P2.y)
            ' The area counts as defined whenever the two points differ. (0,0) and (2,0) give a
            ' defined area with zero height, so IsValidArea is False and Area returns 0.
            _areadefined = (P1 <> P2)
        End Sub
        ''' <summary>
        ''' Create an area from min and max x and y values
        ''' </summary>
        Public Sub New(ByVal xmin As Double, ByVal ymin As Double, ByVal xmax As Double, ByVal ymax As Double)
            _XMin = xmin
            _XMax = xmax
            _YMin = ymin
            _YMax = ymax
            ' Bounds are stored as given, but only strictly increasing pairs mark the area as
            ' defined. Passing xmin = 5 and xmax = 1 leaves it undefined.
            _areadefined = ((_XMin < _XMax) And (_YMin < _YMax))
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' Returns true if the area is a valid one (intitiated AND Not (areas with zero width, height or both) )
        ''' </summary>
        ReadOnly Property IsValidArea() As Boolean
            Get
                ' Zero width or height is tested exactly, without CompTolerance.
                Return ((_areadefined = True) And (_XMax <> _XMin) And (_YMax <> _YMin))
            End Get
        End Property
        Public ReadOnly Property XMin() As Double
            Get
                Return _XMin
            End Get
        End Property
        Public ReadOnly Property XMax() As Double
            Get
                Return _XMax
            End Get
        End Property
        Public ReadOnly Property YMin() As Double
            Get
                Return _YMin
            End Get
        End Property
        Public ReadOnly Property YMax() As Double
            Get
                Return _YMax
            End Get
        End Property
        Public ReadOnly Property Width() As Double
            Get
                Return _XMax - _XMin
            End Get
        End Property
        Public ReadOnly Property Height() As Double
            Get
                Return _YMax - _YMin
            End Get
        End Property
        ''' <summary>
        ''' The area of an area
        ''' </summary>
        ReadOnly Property Area() As Double
            Get
                ' An area that was never defined reports 0, whatever its stored bounds are.
                If _areadefined Then
                    Return (_XMax - _XMin) * (_YMax - _YMin)
                Else
                    Return 0
                End If
            End Get
        End Property
        ''' <summary>
        ''' The points of the area 
        ''' </summary>
        ReadOnly Property LowerLeftPoint() As Point2D
            Get
                Return New Point2D(_XMin, _YMin)
            End Get
        End Property
        ReadOnly Property LowerRightPoint() As Point2D
            Get
                Return New Point2D(_XMax, _YMin)
            End Get
        End Property
        ReadOnly Property UpperLeftPoint() As Point2D
            Get
                Return New Point2D(_XMin, _YMax)
            End Get
        End Property
        ReadOnly Property UpperRightPoint() As Point2D
            Get
                Return New Point2D(_XMax, _YMax)
            End Get
        End Property
#End Region

#Region "Public functions"
        Public Overrides Function ToString() As String
            ' Values use the default Double formatting, so the decimal separator follows the
            ' current culture. Separating with ";" keeps x and y apart when that separator is a
            ' comma.
            Return "{Min: {" & XMin.ToString & ";" & YMin.ToString & "} Max: {" & XMax.ToString & ";" & YMax.ToString & "}}"
        End Function
        Public Function ToStringFormat(ByVal Format As String) As String
            Return "{Min: {" & XMin.ToString(Format) & ";" & YMin.ToString(Format) & "} Max: {" & XMax.ToString(Format) & ";" & YMax.ToString(Format) & "}}"
        End Function
        ''' <summary>
        ''' Add a point (x,y) to an area and re-calculate the bounding box of this area (enlarge as needed)
        ''' </summary>
        Public Overloads Sub AddPoint(ByVal x As Double, ByVal y As Double)
            ' On an undefined area the first added point collapses all four bounds onto that
            ' point.
            _AddPoint(x, y)
        End Sub
        ''' <summary>
        ''' Add a point (P) to an area and re-calculate the bounding box of the area (enlarge as needed)
        ''' </summary>
        Public Overloads Sub AddPoint(ByVal p As Point2D)
            _AddPoint(p.x, p.y)
        End Sub
        ''' <summary>
        ''' Add an area to another area and re-calculate the new building box (enlarge as needed)
        ''' </summary>
        ''' <param name="a">Area to add</param>
        Public Overloads Sub AddArea(ByVal a As Area2D)
            ' Adding the two extreme corners is enough, because every point of a lies between
            ' them.
            _AddPoint(a.XMin, a.YMin)
            _AddPoint(a.XMax, a.YMax)
        End Sub
        ''' <summary>
        ''' Move the area dx dy
        ''' </summary>
        Public Sub Move(ByVal dx As Double, ByVal dy As Double)
            ' Moving keeps width, height and the defined state unchanged.
            _XMin += dx
            _XMax += dx
            _YMin += dy
            _YMax += dy
        End Sub
        ''' <summary>
        ''' Set the new lower left corner of the area - the width and Height does not change
        ''' </summary>
        Public Sub MoveAbsolute(ByVal Posx As Double, ByVal Posy As Double)
            ' Width and height must be read before _XMin and _YMin are overwritten, because both
            ' are derived from them.
            Dim selfwidth As Double = Width
            Dim selfheight As Double = Height
            _XMin = Posx
            _XMax = Posx + selfwidth
            _YMin = Posy
            _YMax = Posy + selfheight
        End Sub
        ''' <summary>
        ''' Copy an area
        ''' </summary>
        ''' <param name="Source">Source Area to copy</param>
        Public Sub Copy(ByVal Source As Area2D)
            ' The bounds and the defined flag are copied from the source.
            _XMin = Source.XMin
            _XMax = Source.XMax
            _YMin = Source.YMin
            _YMax = Source.YMax
            _areadefined = Source._areadefined

        End Sub
        ''' <summary>
        ''' Resize the current area without affecting the Xmin/Ymin values
        ''' </summary>
        Public Sub Resize(ByVal NewWidth As Double, ByVal NewHeigth As Double)
            ' The sign of the new size is not checked, so a negative width puts XMax below XMin.
            _XMax = _XMin + NewWidth
            _YMax = _YMin + NewHeigth
        End Sub
        Public Overloads Function IsPointInside(ByVal x As Double, ByVal y As Double) As Boolean
            Return _IsPointInside(x, y)
        End Function
        Public Overloads Function IsPointInside(ByVal p As Point2D) As Boolean
            Return _IsPointInside(p.x, p.y)
        End Function
        ''' <param name="a">Area to test</param>
        ''' <returns>True if the area is inside</returns>
        Public Function IsAreaInside(ByVal a As Area2D) As Boolean
            ' A box lies inside another box when both of its extreme corners do, since the inner
            ' box spans only the region between those corners.
            Return (_IsPointInside(a.XMin, a.YMin) And _IsPointInside(a.XMax, a.YMax))
        End Function
        ''' <param name="a">Area to test</param>
        ''' <returns>TRUE if Area b is outside Area A</returns>
        ''' <remarks>Area is defined by a maximum and a minimum point</remarks>
        Public Function IsAreaOutside(ByVal a As Area2D) As Boolean
            ' Both areas must be valid. With zero width or height on either side, the result is
            ' True, so such areas never intersect anything.
            If Me.IsValidArea And a.IsValidArea Then
                Dim _return As Boolean
                ' Each test is a strict separation on one axis. One separated axis is enough to
                ' put the areas apart.
                _return = _return Or (a.XMax < Me.XMin)
                _return = _return Or (a.XMin > Me.XMax)
                _return = _return Or (a.YMax < Me.YMin)
                _return = _return Or (a.YMin > Me.YMax)
                ' Edges that coincide within CompTolerance also count as outside. With this area
                ' at x 0..1 and a at x 1..2, the result is True.
                If Not _return Then
                    ' Net touch each other, check for tolerance here
                    _return = _return Or (MathExt.EqualWithTolerance(a.XMax, Me.XMin, CompTolerance))
                    _return = _return Or (MathExt.EqualWithTolerance(a.XMin, Me.XMax, CompTolerance))
                    _return = _return Or (MathExt.EqualWithTolerance(a.YMax, Me.YMin, CompTolerance))
                    _return = _return Or (MathExt.EqualWithTolerance(a.YMin, Me.YMax, CompTolerance))
                    Return _return
                Else
                    Return _return
                End If
            Else
                ' if one of the areas is invalid, return TRUE, so it is seen as NOT intersecting
                Return True
            End If
        End Function
        ''' <param name="a">Area to test</param>
        ''' <returns>True if a intersects with Me</returns>
        ''' <remarks>If both areas have a common point then the two areas interesects</remarks>
        Public Function AreaIntersects(ByVal a As Area2D) As Boolean
            ' Because this negates IsAreaOutside, invalid areas and areas that only share an edge
            ' within tolerance are reported as not intersecting.
            Return Not IsAreaOutside(a)
        End Function

        ''' <summary>
        ''' Compare two areas. The function takes in account the tolerance when comparing the area coordinates
        ''' </summary>
        Public Shared Operator =(ByVal a As Area2D, ByVal b As Area2D) As Boolean
            ' Do not neglect tolerance
            If a.IsValidArea And b.IsValidArea Then
                ' All four bounds must match within CompTolerance. An invalid area is unequal even
                ' to itself, so <> returns True for it.
                Return (MathExt.EqualWithTolerance(a.XMin, b.XMin, CompTolerance) And MathExt.EqualWithTolerance(a.YMin, b.YMin, CompTolerance) And _
                   MathExt.EqualWithTolerance(a.XMax, b.XMax, CompTolerance) And MathExt.EqualWithTolerance(a.YMax, b.YMax, CompTolerance))
            Else
                ' if one of the areas is invalid, return false
                Return False
            End If
        End Operator
        Public Shared Operator <>(ByVal a As Area2D, ByVal b As Area2D) As Boolean
            Return Not (a = b)
        End Operator
        Public Overloads Shared Operator +(ByVal a As Area2D, ByVal b As Area2D) As Area2D
            ' The sum is a new object, and neither operand is changed.
            Dim c As New Area2D(a)
            c.AddArea(b)
            Return c
        End Operator
#End Region

#Region "Private functions"
        ''' <summary>
        ''' Bounds grow only. A point inside the current box changes nothing.
        ''' </summary>
        Private Sub _AddPoint(ByVal x As Double, ByVal y As Double)
            ' Real New MinMax coodrinates 
            If Not _areadefined Then
                ' The first point sets both the minimum and the maximum, so a single point gives a
                ' zero-size area.
                _XMin = x
                _XMax = x
            Else
                ' A value below the minimum cannot also be above the maximum while XMin <= XMax,
                ' so the else branch is enough.
                If x < _XMin Then
                    _XMin = x
                Else
                    If x > _XMax Then
                        _XMax = x
                    End If
                End If
            End If

            ' The Y branch must see the same defined state as the X branch. For that reason the
            ' flag is set only after both axes are updated.
            If Not _areadefined Then
                _YMin = y
                _YMax = y
            Else
                If y < _YMin Then
                    _YMin = y
                Else
                    If y > _YMax Then
                        _YMax = y
                    End If
                End If
            End If
            ' Set last: see the note above the Y branch.
            _areadefined = True
        End Sub


        Private Function _IsPointInside(ByVal x As Double, ByVal y As Double) As Boolean
            ' Each axis is checked against its own interval with the shared tolerance, and the
            ' first failing axis ends the test.
            If Not MathExt.IsInIntervall(x, _XMin, _XMax, CompTolerance) Then Return False
            If Not MathExt.IsInIntervall(y, _YMin, _YMax, CompTolerance) Then Return False
            Return True
        End Function
#End Region

    End Class
End Namespace
