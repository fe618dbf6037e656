' Provides 2D vector arithmetic, 3×3 homogeneous matrices and line geometry as free functions over
' plain value structures, plus tests that place a point against a line or a circle. Point2 serves
' both as point and as vector. Line2 carries a line in two forms at once, implicit N·p + c = 0 and
' explicit U + t·V, and the conversion routines keep them matched so that V2Perpendicular(V) = N.
' Several line queries go through V2PointOnLineNearestPoint, which reads the Normalized flag to
' decide whether c + N·p is already a signed distance. The classifiers return the LINE_* or CIRC_*
' codes and count a point as lying on the line or circle within an absolute tolerance.
Imports System.Math

Module Bibliothek_2d

    Private Const Pi As Double = 3.14159265359
    ''' <summary>
    ''' Default absolute tolerance, in drawing units, for counting a point as lying on a line or on
    ''' a circle.
    ''' </summary>
    Private Const DEF_TOL As Double = 0.00001
    Public Structure Matrix3
        ''' <summary>
        ''' Element is Nothing in a default Matrix3, so Initialize must run before any element is
        ''' indexed, as V2MatMul does; both indices run 0..2, and under the row-vector convention of
        ''' V2MulPointByMatrix row 2 holds the translation.
        ''' </summary>
        <VBFixedArray(2, 2)> Public Element(,) As Double

        Public Sub Initialize()
            ReDim Element(2, 2)
        End Sub
    End Structure

    Public Structure Point2
        Public x As Double
        Public y As Double
    End Structure
    'Strecke mit Vektor
    Public Structure Line2
        ''' <summary>
        ''' N and c give the implicit form N·p + c = 0, while U and V give the explicit form U +
        ''' t·V; Normalized tells V2PointOnLineNearestPoint that N has unit length, so the division
        ''' by |N| can be skipped.
        ''' </summary>
        Public N As Point2
        Public c As Double
        Public U As Point2
        Public V As Point2
        Public Normalized As Boolean
    End Structure

    Public Structure Box2
        Public Min As Point2
        Public May As Point2
    End Structure
    ''' <summary>
    ''' LINE_*, ARC_* and CIRC_* share the values 1, 2 and 3, so the codes from different tests are
    ''' equal as numbers.
    ''' </summary>
    Public Const LINE_LEFT As Short = 1
    Public Const LINE_RIGHT As Short = 2
    Public Const LINE_ON As Short = 3
    Public Const ARC_LEFT As Short = 1
    Public Const ARC_RIGHT As Short = 2
    Public Const ARC_ON As Short = 3
    Public Const CIRC_INSIDE As Short = 1
    Public Const CIRC_OUTSIDE As Short = 2
    Public Const CIRC_ON As Short = 3

    Public Function V2SquaredLenght(ByRef a As Point2) As Double
        V2SquaredLenght = a.x * a.x + a.y * a.y
    End Function

    Public Function V2Length(ByRef a As Point2) As Double
        V2Length = Sqrt(V2SquaredLenght(a))
    End Function

    Public Function V2Reflect(ByRef a As Point2) As Point2
        V2Reflect.x = -a.x
        V2Reflect.y = -a.y
    End Function

    ''' <summary>
    ''' Turns a vector by +90°, mapping (x, y) to (−y, x); for example (1, 0) becomes (0, 1).
    ''' </summary>
    Public Function V2Perpendicular(ByRef a As Point2) As Point2
        Dim nx As Double
        nx = -a.y
        V2Perpendicular.y = a.x
        V2Perpendicular.x = nx
    End Function

    ''' <summary>
    ''' A zero vector is returned unchanged rather than divided by zero, so the result is not always
    ''' of unit length.
    ''' </summary>
    Public Function V2Normalize(ByRef a As Point2) As Point2
        Dim l As Double
        l = V2Length(a)
        If l <> 0.0# Then
            V2Normalize.x = a.x / l
            V2Normalize.y = a.y / l
        Else
            V2Normalize = a
        End If

    End Function
    ''' <summary>
    ''' Returns a vector of length |Newlen| along a; a negative Newlen points the opposite way,
    ''' which gives V2PointOnLineNearestPoint its signed offsets. A zero-length a is returned
    ''' unchanged.
    ''' </summary>
    Public Function V2Scale(ByRef a As Point2, ByRef Newlen As Double) As Point2
        Dim l As Double
        l = V2Length(a)
        If l <> 0.0# Then
            V2Scale.x = Newlen * a.x / l
            V2Scale.y = Newlen * a.y / l
        Else
            V2Scale = a
        End If
    End Function

    Public Function V2Add(ByRef a As Point2, ByRef b As Point2) As Point2
        V2Add.x = a.x + b.x
        V2Add.y = a.y + b.y
    End Function

    Public Function V2Sub(ByRef a As Point2, ByRef b As Point2) As Point2
        V2Sub.x = a.x - b.x
        V2Sub.y = a.y - b.y
    End Function
    Public Function V2Dot(ByRef a As Point2, ByRef b As Point2) As Double
        V2Dot = a.x * b.x + a.y * b.y
    End Function

    ''' <summary>
    ''' alpha 0 gives Lo and 1 gives Hi; values outside 0..1 extrapolate along the same line.
    ''' </summary>
    Public Function V2Lerp(ByRef Lo As Point2, ByRef Hi As Point2, ByRef alpha As Double) As Point2
        V2Lerp.x = Lo.x + (Hi.x - Lo.x) * alpha
        V2Lerp.y = Lo.y + (Hi.y - Lo.y) * alpha
    End Function

    Public Function V2Combine(ByRef a As Point2, ByRef b As Point2, ByRef ascl As Double, ByRef bscl As Double) As Point2
        V2Combine.x = ascl * a.x + bscl * b.x
        V2Combine.y = ascl * a.y + bscl * b.y
    End Function

    Public Function V2Mul(ByRef a As Point2, ByRef b As Point2) As Point2
        V2Mul.x = a.x * b.x
        V2Mul.y = a.y * b.y
    End Function

    Public Function V2DistanceBetweenPoints(ByRef a As Point2, ByRef b As Point2) As Double
        Dim x As Double
        Dim y As Double
        x = a.x - b.x
        y = a.y - b.y
        V2DistanceBetweenPoints = Sqrt(x * x + y * y)
    End Function
    ''' <summary>
    ''' Treats p as the row vector (x, y, 1) times m and divides by the resulting w when it is
    ''' nonzero. For example, identity with Element(2,0) = 5 maps (1, 2) to (6, 2).
    ''' </summary>
    Public Function V2MulPointByMatrix(ByRef p As Point2, ByRef m As Matrix3) As Point2
        Dim l As Double
        V2MulPointByMatrix.x = p.x * m.Element(0, 0) + p.y * m.Element(1, 0) + m.Element(2, 0)
        V2MulPointByMatrix.y = p.x * m.Element(0, 1) + p.y * m.Element(1, 1) + m.Element(2, 1)
        l = p.x * m.Element(0, 2) + p.y * m.Element(1, 2) + m.Element(2, 2)
        If l <> 0.0# Then
            V2MulPointByMatrix.x = V2MulPointByMatrix.x / l
            V2MulPointByMatrix.y = V2MulPointByMatrix.y / l
        End If
    End Function

    ''' <summary>
    ''' Element(j,i) = Σk a(j,k)·b(k,i), so with row vectors a point multiplied by the result equals
    ''' applying a first and then b.
    ''' </summary>
    Public Function V2MatMul(ByRef a As Matrix3, ByRef b As Matrix3) As Matrix3
        Dim i As Short
        Dim j As Short
        Dim k As Short
        V2MatMul = New Matrix3()
        V2MatMul.Initialize()
        For j = 0 To 2
            For i = 0 To 2
                V2MatMul.Element(j, i) = 0.0#
                For k = 0 To 2
                    V2MatMul.Element(j, i) += a.Element(j, k) * b.Element(k, i)
                Next
            Next
        Next
    End Function

    ''' <summary>
    ''' Yields (c·x + s·y, s·x − c·y); with alpha 0, (x, y) becomes (x, −y). V2PointIsLeftFromLine
    ''' relies on the y of the result.
    ''' </summary>
    Public Function V2RotatePoint(ByRef p1 As Point2, ByRef alpha As Double) As Point2
        Dim s As Double
        Dim c As Double
        s = Sin(alpha)
        c = Cos(alpha)
        V2RotatePoint.x = c * p1.x + s * p1.y
        V2RotatePoint.y = s * p1.x - c * p1.y
    End Function

    ''' <summary>
    ''' c is divided by the old |N| before N is normalized, so the same points still satisfy the
    ''' equation; U is kept as is.
    ''' </summary>
    Public Function V2LineNormalize(ByRef l As Line2) As Line2
        V2LineNormalize.c = l.c / V2Length(l.N)
        V2LineNormalize.N = V2Normalize(l.N)
        V2LineNormalize.V = V2Normalize(l.V)
        V2LineNormalize.U = l.U
        V2LineNormalize.Normalized = True
    End Function
    Public Function V2LineDistanceFromPoint(ByRef l As Line2, ByRef p As Point2) As Double
        Dim i As Point2
        i = V2PointOnLineNearestPoint(l, p)
        V2LineDistanceFromPoint = V2DistanceBetweenPoints(p, i)
    End Function

    ''' <summary>
    ''' d is the signed distance of p from the line, divided by |N| first unless the line is
    ''' normalized, and the foot is p moved back by d along N. Example: N = (1, 0), c = −1 (line x =
    ''' 1), p = (3, 5) gives d = 2 and the foot (1, 5).
    ''' </summary>
    Public Function V2PointOnLineNearestPoint(ByRef l As Line2, ByRef p As Point2) As Point2
        Dim d As Double
        d = l.c + V2Dot(l.N, p)
        If Not l.Normalized Then
            Dim le As Double = V2Length(l.N)
            d = d / le
            V2PointOnLineNearestPoint = V2Sub(p, V2Scale(l.N, d))
        Else
            V2PointOnLineNearestPoint = V2Sub(p, V2Scale(l.N, d))
        End If
    End Function

    Public Function V2PointOnLineNearestOrigin(ByRef l As Line2) As Point2
        Dim o As Point2
        o.x = 0.0#
        o.y = 0.0#
        V2PointOnLineNearestOrigin = V2PointOnLineNearestPoint(l, o)
    End Function

    ''' <summary>
    ''' U becomes the foot from the origin and V becomes (N.y, −N.x), the direction for which
    ''' V2LineExplicitToImplicit gives back the same N.
    ''' </summary>
    Public Sub V2LineImplicitToExplicit(ByRef l As Line2)
        l.U = V2PointOnLineNearestOrigin(l)
        l.V = V2Perpendicular(V2Reflect(l.N))
    End Sub

    ''' <summary>
    ''' N = (−V.y, V.x) has the length of V, and c is chosen so that U satisfies N·U + c = 0.
    ''' </summary>
    Public Sub V2LineExplicitToImplicit(ByRef l As Line2)
        l.N = V2Perpendicular(l.V)
        l.c = -V2Dot(l.N, l.U)
    End Sub

    ''' <summary>
    ''' Example: (0,0) and (2,0) give V = (1,0), N = (0,1), c = 0, which is the line y = 0.
    ''' Coincident points give zero V and N while Normalized is still True.
    ''' </summary>
    Public Function V2LineThroughTwoPoints(ByRef p1 As Point2, ByRef p2 As Point2) As Line2
        Dim l As Line2
        l.U = p1
        l.V = V2Normalize(V2Sub(p2, p1))
        l.Normalized = True
        V2LineExplicitToImplicit(l)
        V2LineThroughTwoPoints = l
    End Function

    ''' <summary>
    ''' Builds the line from p to its foot on l; when p lies on l, the two points coincide and the
    ''' result takes the zero direction that V2LineThroughTwoPoints gives.
    ''' </summary>
    Public Function V2LinePerpendicularToLineThroughPoint(ByRef l As Line2, ByRef p As Point2) As Line2
        Dim Intersection As Point2
        Intersection = V2PointOnLineNearestPoint(l, p)
        V2LinePerpendicularToLineThroughPoint = V2LineThroughTwoPoints(p, Intersection)
    End Function

    ''' <summary>
    ''' A near-zero N1·V2 means l2 runs parallel to l1, and the function returns False without
    ''' touching Intersection. Otherwise it moves from U2 by −d/tmp, where d is l1's equation at U2.
    ''' V2Scale takes that value as a length along V2's direction, so the point equals U2 + t·V2
    ''' when l2.V has unit length, as lines from V2LineThroughTwoPoints do.
    ''' </summary>
    Public Function V2PointOfIntersectionLineLine(ByVal l1 As Line2, ByVal l2 As Line2, ByRef Intersection As Point2) As Boolean
        Dim tmp As Double
        Dim d As Double

        tmp = V2Dot(l1.N, l2.V)
        If Abs(tmp) < (10 ^ -14) Then

            V2PointOfIntersectionLineLine = False
        Else
            V2PointOfIntersectionLineLine = True
            d = V2Dot(l1.N, l2.U) + l1.c
            Intersection = V2Add(l2.U, V2Scale(l2.V, -d / tmp))
        End If

    End Function
    'Gibt bei Punkt P den Parameter t auf der Geraden QR an. Er befindet sich zwischen 0 und 1, wenn der Punkt auf der Strecke liegt.
    Public Function V2ParameterOfPointOnLineFromPointToPoint(ByVal P As Point2, ByVal Q As Point2, ByVal R As Point2) As Double
        ' Only the axis along which QR spans more is compared, and P's offset from the line is
        ' ignored. Example: Q (0,0), R (4,1), P (1,5) uses x and gives 0.25.
        Dim DeltaX As Double = (R.x - Q.x)
        Dim deltaY As Double = (R.y - Q.y)
        Dim delta As Double
        Dim x As Double
        Dim Xq As Double
        Dim Xr As Double

        If Abs(DeltaX) >= Abs(deltaY) Then
            x = P.x
            Xq = Q.x
            Xr = R.x
            delta = DeltaX
        Else
            x = P.y
            Xq = Q.y
            Xr = R.y
            delta = deltaY
        End If

        ' Both branches return the fraction when x lies between the end coordinates. They return
        ' −1 when x is below the smaller end coordinate and −2 when it is above the larger,
        ' whether that end is Q or R.
        If delta > 0 Then
            If (x - Xq >= 0 And Xr - x >= 0) Then
                V2ParameterOfPointOnLineFromPointToPoint = (x - Xq) / delta
            ElseIf x - Xq < 0 Then
                V2ParameterOfPointOnLineFromPointToPoint = -1
            Else
                V2ParameterOfPointOnLineFromPointToPoint = -2
            End If
        Else
            If (Xq - x >= 0 And x - Xr >= 0) Then
                V2ParameterOfPointOnLineFromPointToPoint = (x - Xq) / delta
            ElseIf Xr - x < 0 Then
                V2ParameterOfPointOnLineFromPointToPoint = -1
            Else
                V2ParameterOfPointOnLineFromPointToPoint = -2
            End If
        End If

    End Function

    ''' <summary>
    ''' Gives the direction angle of p1→p2 counterclockwise from +x, in [0, 2π). Components under
    ''' 1e-14 count as zero, and coincident points give 0.
    ''' </summary>
    Public Function V2LineAngle(ByRef p1 As Point2, ByRef p2 As Point2) As Double
        Dim dx As Double
        Dim dy As Double
        Dim alpha As Double
        dx = p2.x - p1.x
        dy = p2.y - p1.y
        If Abs(dx) < 10 ^ -14 Then dx = 0
        If Abs(dy) < 10 ^ -14 Then dy = 0
        If dx = 0 And dy = 0 Then
            V2LineAngle = 0.0#
            Exit Function
        End If
        If dx = 0.0# Then
            alpha = Pi / 2.0#
            If dy < 0.0# Then alpha = alpha + Pi
        Else
            If dy = 0.0# Then
                alpha = 0.0#
                If dx < 0.0# Then alpha = Pi
            Else
                ' Atan gives an angle in (−π/2, π/2); adding π when it is negative, and again when
                ' dy < 0, moves it into the right quadrant. Example: dx 1, dy −1 gives −π/4, then
                ' 3π/4, then 7π/4.
                alpha = Atan(dy / dx)
                If alpha < 0.0# Then alpha += Pi
                If dy < 0.0# Then alpha += Pi
            End If
        End If
        V2LineAngle = alpha

    End Function

    ''' <summary>
    ''' alpha is the line's direction angle, as V2LineAngle returns it. The transformed y equals
    ''' minus the cross product of (cos α, sin α) with Px − p1, and its size is the perpendicular
    ''' distance. Example: p1 at the origin, alpha 0, Px (0,1) gives y = −1, so LINE_LEFT.
    ''' </summary>
    Public Function V2PointIsLeftFromLine(ByRef Px As Point2, ByRef p1 As Point2, ByRef alpha As Double, Optional ByRef Tolerance As Double = DEF_TOL) As Short
        Dim x As Double
        Dim r As Point2
        r = V2Sub(Px, p1)
        r = V2RotatePoint(r, alpha)
        x = r.y
        If Abs(x) < Tolerance Then
            V2PointIsLeftFromLine = LINE_ON
        ElseIf x < 0.0# Then
            V2PointIsLeftFromLine = LINE_LEFT
        Else
            V2PointIsLeftFromLine = LINE_RIGHT
        End If
    End Function

    ''' <summary>
    ''' The signed gap between Px's distance from the centre and Radius decides the code; within
    ''' Tolerance of the circumference counts as CIRC_ON.
    ''' </summary>
    Public Function V2PointIsInsideCircle(ByRef Px As Point2, ByRef pCenter As Point2, ByRef Radius As Double, Optional ByRef Tolerance As Double = DEF_TOL) As Short
        Dim x As Double
        x = V2Length(V2Sub(Px, pCenter)) - Radius
        If Math.Abs(x) < Tolerance Then
            V2PointIsInsideCircle = CIRC_ON
        ElseIf x < 0.0# Then
            V2PointIsInsideCircle = CIRC_INSIDE
        Else
            V2PointIsInsideCircle = CIRC_OUTSIDE
        End If

    End Function

End Module
