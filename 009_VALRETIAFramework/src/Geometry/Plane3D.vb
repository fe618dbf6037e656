Option Explicit On
Imports VALRETIA.Framework.Math
Namespace Geometry
    ''' <summary>
    ''' A 3D plane stored as A·x + B·y + C·z + D = 0, together with a unit normal N and a point P0.
    ''' </summary>
    Public Class Plane3D
        Inherits GeometryBase

#Region "Private variables"
        Private _IsValidPlane As Boolean = False
        ' Implicit equation 
        ' A*x + B*y + C*z + D = 0
        ' A = a coordinate x value of a nornal vector
        ' B = a coordinate y value of a nornal vector
        ' C = a coordinate z value of a nornal vector
        ' D = constant
        ' A*x + B*y + C*z + D = 0 (for any point(x,y,z) of the plane)
        ' N = is the nornal vector ( N = (A,B,C) over U x V )

        ' Parametric equation
        ' P = U + V * t1 + W * t2
        ' U = Point
        ' V and W = Vectors
        Private _P0 As Point3D
        Private _N As Point3D
        Private _dist As Double
        Private _U As Point3D         'One vector
        Private _V As Point3D         'Another vector
        Private _Normalized As Boolean
        Private _A As Double
        Private _B As Double
        Private _C As Double
        Private _D As Double
#End Region

#Region "Constructors"
        Sub New(ByVal PL As Plane3D)
            ' Create a plane as a clone of the given plane
            _N = New Point3D((PL._N))
            _P0 = New Point3D((PL._P0))
            _dist = PL._dist
            _U = New Point3D((PL._U))
            _V = New Point3D((PL._V))
            _Normalized = PL._Normalized
            _A = PL._A
            _B = PL._B
            _C = PL._C
            _D = PL._D
            _IsValidPlane = PL._IsValidPlane
        End Sub
        ' Create an instance of a plane through three points
        Sub New(ByVal p1 As Point3D, ByVal p2 As Point3D, ByVal p3 As Point3D)
            ' For collinear points the plane is marked invalid and all other fields are left
            ' unset.
            If p1.Collinear(p2, p3) Then
                _IsValidPlane = False
                Exit Sub

            End If
            _IsValidPlane = True
            _P0 = New Point3D(p1)
            _U = New Point3D(p2 - p1)
            _V = New Point3D(p3 - p1)
            ' N is the unit normal. A, B and C below hold the same cross product U × V, not
            ' normalized.
            _N = _U.Cross(_V).Normalize()
            _A = p2.y * p3.z - p3.y * p2.z - p1.y * (p3.z - p2.z) + p1.z * (p3.y - p2.y)
            _B = p1.x * (p3.z - p2.z) - (p2.x * p3.z - p3.x * p2.z) + p1.z * (p2.x - p3.x)
            _C = p1.x * (p2.y - p3.y) - p1.y * (p2.x - p3.x) + (p2.x * p3.y - p3.x * p2.y)
            ' (p1 × p2)·p3 equals (A,B,C)·p1, so this gives D = -(A,B,C)·p1. For p1 = (0,0,1), p2
            ' = (1,0,1) and p3 = (0,1,1): A,B,C = (0,0,1) and D = -1, the plane z = 1.
            _D = -(p1.Cross(p2) * p3)
        End Sub
        ' Create an instance of a plane that passes through p1 and normal n
        Sub New(ByVal p1 As Point3D, ByVal n As Point3D)
            _A = n.x
            _B = n.y
            _C = n.z
            _D = -n * p1
            _N = n.Normalize()
            _P0 = New Point3D(p1)
            ' The plane is invalid when all three normal components are below CompTolerance.
            _IsValidPlane = Not (System.Math.Abs(_A) < CompTolerance And System.Math.Abs(_B) < CompTolerance And System.Math.Abs(C) < CompTolerance)
        End Sub
#End Region

#Region "Properties"
        ReadOnly Property IsValidPlane() As Boolean
            Get
                Return _IsValidPlane
            End Get
        End Property
        ' Return a point on the plane
        ReadOnly Property P0() As Point3D
            Get
                Return New Point3D(_P0)
            End Get
        End Property

        ' Return the unit normal of the plane
        ReadOnly Property N() As Point3D
            Get
                Return New Point3D(_N)
            End Get
        End Property

        ' Return the distance to the plane
        ReadOnly Property dist() As Double
            Get
                Return _dist
            End Get
        End Property

        ' Return the vector U, whose base point is 
        ' the same of the plane
        ReadOnly Property U() As Point3D
            Get
                Return (New Point3D(_U))
            End Get
        End Property

        ' Return the vector V, whose base point is 
        ' the same of the plane
        ReadOnly Property V() As Point3D
            Get
                Return (New Point3D(_V))
            End Get
        End Property

        ' Define this plane based on implicit form ( A*x + B*y + C*z + D = 0 )
        ' A = value of the coordinate x of a nornal vector
        ' B = value of the coordinate y of a nornal vector
        ' C = value of the coordinate z of a nornal vector
        ' D = constant
        ReadOnly Property A() As Double
            Get
                Return _A
            End Get
        End Property
        ReadOnly Property B() As Double
            Get
                Return _B
            End Get
        End Property
        ReadOnly Property C() As Double
            Get
                Return _C
            End Get
        End Property
        ReadOnly Property D() As Double
            Get
                Return _D
            End Get
        End Property

        ' Return if the associated vectors U and V
        ' were normalized
        ReadOnly Property IsNormalized() As Boolean
            Get
                Return _Normalized
            End Get
        End Property

#End Region

#Region "Functions"
        ' Overriden version of the ToString function, 
        Overrides Function ToString() As String
            Return String.Format("{{ {0}*x + {1}*y + {2}*z + {3} = 0 }}", _A, _B, _C, _D)
        End Function

        ' Check if a point P lies inside the plane 
        Function IsPointOnPlane(ByVal P As Point3D) As Boolean
            Dim Determinant As Double
            ' N is unit, so this product is the signed distance of P from the plane.
            Determinant = (N * (P - _P0))
            Return MathExt.EqualWithTolerance(Determinant, 0, CompTolerance)
        End Function

        ' Return the distance to a point P
        Function Distance(ByVal Px As Point3D) As Double
            Dim NUM As Double = System.Math.Abs((A * Px.x + B * Px.y + C * Px.z + D))
            ' (A,B,C) need not be unit, so the distance is divided by its length. For the plane z
            ' - 1 = 0 and the point (0,0,4), the result is 3/1 = 3.
            If NUM > 0 Then Return NUM / New Point3D(A, B, C).Length Else Return 0
        End Function

        ' Determine if two planes are perpendicular
        Function IsPerpendicular(ByVal Plane As Plane3D) As Boolean
            Return IsZero(A * Plane.A + B * Plane.B + C * Plane.C)
        End Function

        ' Determine if two planes are parallel
        Function IsParallel(ByVal Plane As Plane3D) As Boolean
            Return N.Cross(Plane.N).IsOrigin()
        End Function

        ' Line - Intersections
        Function LineIntersect(ByVal L As Line3D) As Point3D
            ' A zero den means the line runs parallel to the plane, including a line lying in it,
            ' and Nothing is returned.
            Dim den As Double = A * L.a + B * L.b + C * L.c
            Dim px, py, pz As Double
            If IsZero(den) Then Return Nothing
            Dim num As Double = -(A * L.P0.x + B * L.P0.y + C * L.P0.z + D)
            ' Point of intersection
            px = L.P0.x + L.a * num / den
            py = L.P0.y + L.b * num / den
            pz = L.P0.z + L.c * num / den
            Return New Point3D(px, py, pz)
        End Function
#End Region

#Region "Operator and override functions"
        Public Overloads Shared Operator =(ByVal a As Plane3D, ByVal b As Plane3D) As Boolean
            Dim PM As Double = 1.0
            ' b is scaled so both equations share the same D before A, B and C are compared. a =
            ' (2,0,0,-2) and b = (1,0,0,-1) give PM = 2 and compare equal.
            If b.D <> 0 Then

                PM = a.D / b.D
            ElseIf Not IsZero(a.D) Then
                Return False
            Else
                Return New Point3D(a.A, a.B, a.C).Cross(New Point3D(b.A, b.B, b.C)).IsOrigin()
            End If
            Return (MathExt.EqualWithTolerance(a.A, b.A * PM, CompTolerance) And MathExt.EqualWithTolerance(a.B, b.B * PM, CompTolerance) And MathExt.EqualWithTolerance(a.C, b.C * PM, CompTolerance))
        End Operator
        Public Overloads Shared Operator <>(ByVal a As Plane3D, ByVal b As Plane3D) As Boolean
            Return Not (a = b)
        End Operator
#End Region

    End Class
End Namespace
