Option Explicit On
Imports VALRETIA.Framework.Math
Namespace Geometry
    ''' <summary>
    ''' A 2D line kept in two forms: implicit N·P + c = 0, and parametric U + V·t. Every setter
    ''' rebuilds one form from the other so both describe the same line.
    ''' </summary>
    Public Class Line2D
        Inherits GeometryBase

#Region "Private variables"

        ' Implicit equation 
        ' N * P + c = 0
        ' N *P = 0 (satisfy for any point P(x,y) of the line
        ' N = (a,b)  
        '   a and b are the coorinate x and y of vector N
        ' c = constant

        Private N As Point2D        'Perpendicular vector
        Private c As Double         'Constant
        ' Specify if the current line is normalized. A normalized vector
        ' is one that is perpendicular to some vector which exists on 
        ' the X-axis or Y-axis. N = (a,b) will normalize if and only if:
        ' a = 1 or b = 1 or -1
        Private U As Point2D        'Beginning parametric point
        Private V As Point2D        'End parametric point
        ' Parametric equation 
        ' S = U + V * t
        ' U = Point(x,y) (satisfy for t = 0)
        ' V = Vector (V1,V2) .. V1 is the coordinate x value of vector V 
        '                       and V2 is the coordinate y value of vector V 
        ' S = Point(x,y) 
        '    x = U.x + V.x * t
        '    y = U.y + V.y * t
        Private Normalized As Boolean 'Normalize the line if parallel with X- or Y-axes 
#End Region

#Region "Constructors"
        ' Creates an empty Line2D
        Sub New()
            ' Create an empty line at the origin of the coordinates
            N = New Point2D()
            c = 0.0
            U = New Point2D()
            V = New Point2D()
            Normalized = False
        End Sub
        ' Create a Line2D that is a clone to the parameter Line2D
        Sub New(ByVal lLine As Line2D)
            ' Create a line as a copy of the given line
            N = New Point2D(lLine.N)
            c = lLine.c
            U = New Point2D(lLine.U)
            V = New Point2D(lLine.V)
            Normalized = lLine.Normalized
        End Sub
        Sub New(ByVal p1 As Point2D, ByVal p2 As Point2D)
            ' Create a line that crosses P1 and P2
            U = New Point2D(p1)
            V = (p2 - p1).Normalize()
            Normalized = True
            N = New Point2D()
            ' Normalized is set without calling Normalize. This relies on V having been made unit
            ' just above.
            ExplicitToImplicit()
        End Sub
#End Region

#Region "Properties"
        Public ReadOnly Property pN() As Point2D
            Get
                Return New Point2D(N)
            End Get
        End Property

        Public ReadOnly Property dC() As Double
            Get
                Return c
            End Get
        End Property
        Public ReadOnly Property pU() As Point2D
            Get
                Return New Point2D(U)
            End Get
        End Property
        Public ReadOnly Property pV() As Point2D
            Get
                Return New Point2D(V)
            End Get
        End Property
        Public ReadOnly Property IsNormalized() As Boolean
            Get
                Return Normalized
            End Get
        End Property

#End Region

#Region "Functions"
        ''' <summary>
        ''' Copy a Line2D to another Line2D
        ''' </summary>
        ''' <param name="lLine">Source</param>
        Sub Copy(ByVal lLine As Line2D)
            ' Create a line as a copy of the given line
            N = New Point2D(lLine.N)
            c = lLine.c
            U = New Point2D(lLine.U)
            V = New Point2D(lLine.V)
            Normalized = lLine.Normalized
        End Sub

        ' Create a string representation of the line in IMPLICIT form
        Overrides Function ToString() As String
            ' IIf evaluates both branches, which is harmless here because both are constant
            ' strings.
            Return "{N:" & N.ToString & ";" & c.ToString & ";U:" & U.ToString & ";V:" & V.ToString & ";" &
                    IIf(Normalized, "Norm", "NotNorm") & "}"
        End Function
        Function ToStringFormat(ByVal Format As String) As String
            Return "{N:" & N.ToStringFormat(Format) & ";" & c.ToString(Format) & ";U:" & U.ToStringFormat(Format) & ";V:" & V.ToStringFormat(Format) & ";" &
                    IIf(Normalized, "Norm", "NotNorm") & "}"
        End Function

        ' Set the Line2D data based on the implicit form 
        ' N * P + c = 0
        ' If the line is set by the SetImplicit function then 
        ' the line is defined by: 
        '   N = Point2D given as a parameter
        '   c = double given as a parameter
        '   U = point on the line nearest to the origin of the coordinates axis
        '   V = Point2D based on the current N vector
        '   The line is normalized at the end
        Overloads Sub SetImplicit(ByVal pNormal As Point2D, ByVal dc As Double)
            ' The normal is copied so that later changes to pNormal do not affect the line.
            N = New Point2D(pNormal)
            c = dc
            ' Normalized must be False before ImplicitToExplicit. That makes the nearest-point
            ' step divide by the length of N, which may not be unit yet.
            Normalized = False
            ImplicitToExplicit()
            Normalize()
        End Sub

        ' Set the Line2D data based on the parametric form 
        ' S = U + V * t
        ' If the line is set with the SetExplicit function then the 
        ' line is defined by: 
        '   N = Point2D perpendicular to V
        '   c = double 
        '   U = Point2D given as a parameter
        '   V = Point2D given as a parameter
        '   The line is normalized at the end
        Overloads Sub SetExplicit(ByVal pU As Point2D, ByVal pV As Point2D)
            U = New Point2D(pU)
            V = New Point2D(pV)
            ' The flag is cleared first so that Normalize below always rescales N, V and c.
            Normalized = False
            ExplicitToImplicit()
            Normalize()
        End Sub

        Sub Normalize()
            ' Normalize the vector N, the vector V and the constant c
            c = c / N.Length()
            N.NormalizeMe()
            V.NormalizeMe()
            Normalized = True 'definetly normalized=true
        End Sub

        Sub ThroughTwoPoints(ByVal p1 As Point2D, ByVal p2 As Point2D)
            ' N is replaced entirely by ExplicitToImplicit, so its previous value does not matter.
            U = New Point2D(p1)
            V = (p2 - p1).Normalize()
            Normalized = True
            ExplicitToImplicit()
        End Sub

        Function IsParallelTo(ByVal Line As Line2D)
            ' Check if the Line is parallel with another line
            ' Both lines must be normalized
            If (IsNormalized And Line.IsNormalized) = True Then
                'Compare normals instead of Points because rounding error occur due to point normalizing
                Return (pN = Line.pN Or pN = -Line.pN)
            Else
                Return False
            End If
        End Function
        Function IsCollinearTo(ByVal Line As Line2D)
            ' Check if the Line is collinear with another line
            ' Both lines must be normalized
            If (IsNormalized And Line.IsNormalized) = True Then
                'Compare normals instead of Points because rounding error occur due to point normalizing
                Return (pN = Line.pN And System.Math.Abs(c - Line.c) <= CompTolerance) Or (pN = -Line.pN And System.Math.Abs(c + Line.c) <= CompTolerance)
            Else
                Return False
            End If
        End Function

        ' Get the distance from point to a line
        Function DistanceFromPoint(ByRef p As Point2D) As Double
            ' Find a point on the line which is also on the perpendicular line
            ' through the current point
            Dim pP As Point2D = PointOnLineNearestPoint(p)
            Return p.DistanceBetweenPoints(pP)
        End Function

        ' Return a point on a line that is the nearest to a given point
        Function PointOnLineNearestPoint(ByRef p As Point2D) As Point2D
            ' Get a point on the line which is also on the perpendicular line
            ' through the parameter point
            Dim l As Double
            ' With a unit N, l is the signed distance of p from the line. For N = (0,1) and c = -2
            ' (the line y = 2), p = (5,5) gives l = 3 and the foot point (5,2).
            l = c + N * p
            ' If the line is not normalized, divide by the length of the normal
            If Normalized = False Then l = l / N.Length
            Return New Point2D(p - N.Scale(l))
        End Function

        ' Return a point that is on the current line, and which is the nearest to

        ' the origin of the coordinates system of the current application
        Function PointOnLineNearestOrigin() As Point2D
            ' Get the point on the line which is the nearest to the 
            ' origin of the coordinates
            Dim Zeros As New Point2D(0, 0)
            Return PointOnLineNearestPoint(Zeros)
        End Function

        ' Return the point that represents the intersection of two lines
        Function PointIntersectWithLine(ByVal m As Line2D) As Point2D
            ' Return the intersection point between the line and 
            ' another line given as a parameter
            Dim zeros As New Point2D(0, 0)
            Dim den As Double = N * m.V
            ' The direction of m is (near) perpendicular to N, so the lines do not cross and
            ' Nothing is returned.
            If System.Math.Abs(den) <= CompTolerance Then Return Nothing
            ' Solves N·(m.U + m.V·t) + c = 0 for t and returns the point at -t along m.
            Return m.pU - m.pV * ((N * m.U + dC) / den)
        End Function

        ' Return a perpendicular line to the current line which passes 
        ' through a given point
        Function PerpendicularLineThroughPoint(ByRef p As Point2D) As Line2D
            ' Return a line that is perpendicular to the current line and 
            ' which passes through a point given as parameter
            Dim cpt As Point2D = PointOnLineNearestPoint(p)
            ' A point already on the line gives p = cpt, so the normal supplies the direction.
            If cpt = p Then cpt = p + N
            Return New Line2D(p, cpt)
        End Function

        ' Determine if two lines intersect
        Function PointOfIntersectionLineLine(ByRef l2 As Line2D, ByRef Intersection As Point2D) As Boolean
            ' Return true and the intersection point between the current line 
            ' and another line which is given as a parameter, if the lines intersect 
            ' Return false if the lines do not intersect
            'Return false if the lines are collinear
            Dim den As Double = N * l2.V
            'Return FALSE if the Normals are at right angle on each other
            If System.Math.Abs(den) < CompTolerance Then Return False
            ' Intersection is written only when True is returned. Otherwise the caller's value is
            ' left as it was.
            Intersection = l2.U + l2.V.Scale(-((N * l2.U + c) / den))
            Return True
        End Function
#End Region

#Region "Operator and override functions"
        Shared Operator =(ByVal a As Line2D, ByVal b As Line2D) As Boolean
            ' Comparing normalizes both operands in place, so the lines passed in are changed by
            ' the comparison.
            If a.IsNormalized = False Then a.Normalize()
            If b.IsNormalized = False Then b.Normalize()
            Return (a.N = b.N And MathExt.EqualWithTolerance(a.c, b.c, CompTolerance))
        End Operator
        Shared Operator <>(ByVal a As Line2D, ByVal b As Line2D) As Boolean
            Return Not (a = b)
        End Operator
#End Region

#Region "Private functions"
        ' Implicit BETWEEN Explicit conversion section

        Private Sub ImplicitToExplicit()
            ' Calculate U and V based on N and c
            Dim uu, VV As Point2D
            ' U becomes the point of the line closest to the origin, and V a direction
            ' perpendicular to N.
            uu = PointOnLineNearestOrigin()
            VV = (-N).Perpendicular()

            ' Sets U and V
            U = uu
            V = VV
        End Sub

        Private Sub ExplicitToImplicit()
            'Calculate N and c based on U and V
            Dim nn As Point2D

            ' c = -(N·U) makes the implicit equation hold at U.
            nn = V.Perpendicular()
            N = nn
            ' Calculate c

            ' After normalization, c represents the distance from the X-axis
            c = (-(N * U))
        End Sub

#End Region

    End Class
End Namespace
