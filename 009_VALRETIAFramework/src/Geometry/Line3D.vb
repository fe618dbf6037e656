Option Explicit On
Imports VALRETIA.Framework.Math
Namespace Geometry
    ''' <summary>
    ''' A 3D line through _P0 with direction _S, where _P1 = _P0 + _S. _S is not unit, so t = 0
    ''' gives P0 and t = 1 gives P1.
    ''' </summary>
    Public Class Line3D
        Inherits GeometryBase

#Region "Private variables"
        ' Parametric equation 
        ' P = U + V * t
        ' U = Point
        ' V = Vector (V.x,V.y,V.z) .. V.x is the coordinate x value of vector V 
        '                            and V.y is the coordinate y value of vector V 
        '                            and V.z is the coordinate z value of vector V
        ' P = Point (x,y.z) 
        '    x = U.x + V.x * t
        '    y = U.y + V.y * t
        '    z = U.z + V.z * t
        Private _P0 As Point3D        'Beginning parametric point
        Private _P1 As Point3D        'End parametric point
        Private _S As Point3D          'Direction vector
        Private _Snorm As Point3D     'Normalized vector
#End Region

#Region "Constructors"
        ' Create a line as a clone of the given line
        Sub New(ByVal lLine As Line3D)
            ' Create a line as a copy of the given line
            _P0 = New Point3D(lLine._P0)
            _P1 = New Point3D(lLine._P1)
            _S = New Point3D(lLine._S)
            _Snorm = New Point3D(lLine._Snorm)
        End Sub
        ' Create a line that crosses P1 and P2
        Sub New(ByVal p1 As Point3D, ByVal p2 As Point3D)
            _P0 = New Point3D(p1)
            _P1 = New Point3D(p2)
            _S = _P1 - _P0
            ' The unit direction is kept separately and used by the equality operator.
            _Snorm = _S.Normalize()
        End Sub
        ' Create a line that starts in a given point and is parrallel 
        ' with the given vector
        Sub New(ByVal P0 As Point3D, ByVal a As Double, ByVal b As Double, ByVal c As Double)
            _P0 = New Point3D(P0)
            _S = New Point3D(a, b, c)
            ' S is the property, which returns a copy of _S. _S must therefore be set on the line
            ' above first.
            _P1 = _P0 + S
            _Snorm = _S.Normalize()
        End Sub
#End Region

#Region "Properties"
        ' Return the beginning parametric point 
        Public ReadOnly Property P0() As Point3D
            Get
                Return New Point3D(_P0)
            End Get
        End Property

        ' Return the end parametric point 
        Public ReadOnly Property P1() As Point3D
            Get
                Return New Point3D(_P1)
            End Get
        End Property

        ' Return the direction vector 
        Public ReadOnly Property S() As Point3D
            Get
                Return New Point3D(_S)
            End Get
        End Property

        ' Return the vector normalized 
        Public ReadOnly Property Snorm() As Point3D
            Get
                Return New Point3D(_Snorm)
            End Get
        End Property

        ' Define the Line3D based on parametric form 
        '    x = a*tx+Px
        '    y = b*ty+Py
        '    z = c*tz+Pz
        Public ReadOnly Property a() As Double
            Get
                Return _S.x
            End Get
        End Property
        Public ReadOnly Property b() As Double
            Get
                Return _S.y
            End Get
        End Property
        Public ReadOnly Property c() As Double
            Get
                Return _S.z
            End Get
        End Property
        Public ReadOnly Property IsValid() As Boolean
            Get
                ' A zero direction vector makes the line invalid.
                Return (S.IsOrigin = False)
            End Get
        End Property
#End Region

#Region "Functions"
        ' Create a string representation of the line 
        Overrides Function ToString() As String
            ' Doubled braces write literal braces around the three parametric equations.
            Return String.Format("{{x={0}+{1}*t; y={2}+{3}*t; z={4}+{5}*t }}", _P0.x, _S.x, _P0.y, _S.y, _P0.z, _S.z)
        End Function
        ' Check if the point P lies on the line
        Function IsPointOnLine(ByVal P As Point3D) As Boolean
            Dim Determinant As Double
            Determinant = DistanceFromPoint(P)
            ' For a line with zero direction the distance is NaN. IsZero(NaN) is False, so no
            ' point lies on such a line.
            Return IsZero(Determinant)
        End Function

        ' Return the distance from point P, to the line
        Function DistanceFromPoint(ByVal P As Point3D) As Double
            ' Check that the line is valid (segment has length > zero)
            Dim num As Double = (_P0 - P).Cross(_S).SquaredLength()
            Dim den As Double = _S.SquaredLength()
            If IsZero(den) Then Return Double.NaN
            Return System.Math.Sqrt(num / den)
        End Function

        ' Calculate distance from the point P to the nearest point on the line
        Function DistancePointToLineSegment(ByVal P As Point3D) As Double
            ' Return the distance between the line and 
            ' a point given as parameter
            ' Math from Discrete computational geometry of Sack and Urrutia
            Dim dOffset As Double
            Dim w0 As Point3D = P - P0
            ' dOffset / |S|² is the parameter of the projected point. A value of 0 or less lies
            ' before P0, and a value of |S|² or more lies past P1.
            dOffset = w0 * S
            If dOffset <= 0 Then Return P.Distance(P0)
            Dim SSquared As Double = S * S
            If (SSquared <= dOffset) Then Return P.Distance(P1)
            Dim dDiv = dOffset / SSquared
            ' With S = (2,0,0) and P = (1,3,0), the parameter is 2/4 = 0.5, the foot point is
            ' (1,0,0) and the distance is 3.
            Dim pProjectedPt As Point3D = P0 + S * dDiv
            Return P.Distance(pProjectedPt)
        End Function
        Function Distance(ByVal Line As Line3D) As Double
            Dim N As Point3D = S.Cross(Line.S)
            ' For parallel lines the distance is the distance from Line.P0 to this line.
            If N.IsOrigin() Then
                Dim w As Point3D = Line.P0 - P0
                Dim num As Double = S.Cross(w).SquaredLength()
                If IsZero(num) Then Return 0.00
                Return System.Math.Sqrt(num / S.SquaredLength())
            End If
            Dim p As Point3D = Line.P0 - P0
            Dim num2 As Double = p * N
            If IsZero(num2) Then Return 0.00
            ' The result is signed. Its sign follows the direction of S × Line.S.
            Return num2 / N.Length()
        End Function
        ' Determine if two lines are perpendicular
        Function IsPerpendicular(ByVal Line As Line3D) As Boolean
            'Check the dot product 
            Return IsZero(S * Line.S)
        End Function
        Function IsParallel(ByVal Line As Line3D) As Boolean
            'Check the cross product 
            Return S.Cross(Line.S).IsOrigin()
        End Function
        Function IsCollinear(ByVal Line As Line3D) As Boolean
            ' Check if two lines are collinear
            Return P0.Collinear(P1, Line.P0) And P0.Collinear(P1, Line.P1)
        End Function

#End Region

#Region "Operators and override functions"
        Public Overloads Shared Operator =(ByVal a As Line3D, ByVal b As Line3D) As Boolean
            ' Requires the same start point and the same unit direction. The same line given with
            ' another start point or the opposite direction compares unequal.
            Return (a.P0 = b.P0 And a.Snorm = b.Snorm)
        End Operator
        Public Overloads Shared Operator <>(ByVal a As Line3D, ByVal b As Line3D) As Boolean
            Return Not (a = b)
        End Operator
#End Region

    End Class
End Namespace
