Option Explicit On
Option Strict On 
Option Infer Off

Imports System


Namespace Geometry
   '================================================================================
   ' CLASS Point2D
   '================================================================================
   ''' <summary>
   ''' Class that represents a point or vector in 2D-Space
   '''  Coordinates are represented by double values
   ''' </summary>
   ''' <remarks>
   ''' Out of laziness it's fields are named x and y insead of Xcoord and Ycoord
   ''' </remarks>
   Partial Public Class Point2D
      Inherits GeometryBase

      '-------------------------------------------------------------------------
      ' SECTION: Class variables
      '-------------------------------------------------------------------------

      ''' <summary>
      ''' The x coordinate of a 2D-Point (or 2D-Vector)
      ''' </summary>
      ''' <remarks></remarks>
      Public Property x As Double

      ''' <summary>
      ''' The y coordinate of a 2D-Point (or 2D-Vector)
      ''' </summary>
      ''' <remarks></remarks>
      Public Property y As Double


      '-------------------------------------------------------------------------
      ' SECTION: Constructors
      '-------------------------------------------------------------------------

      ''' <summary>
      ''' Constructor w/o parameters - Creates a null-point in 2D-Space
      ''' </summary>
      ''' <remarks></remarks>
      Public Sub New()
         x = 0.0
         y = 0.0
      End Sub


      ''' <summary>
      ''' Constructor with parameters - Creates a Point in 2D-Space
      ''' </summary>
      ''' <param name="dx">The x coordinate of a 2D-Point (or 2D-Vector)</param>
      ''' <param name="dy">The y coordinate of a 2D-Point (or 2D-Vector)</param>
      ''' <remarks></remarks>
      Public Sub New(ByVal dx As Double, ByVal dy As Double)
         x = dx
         y = dy
      End Sub


      ''' <summary>
      ''' Constructor with parameters - Creates a Point in 2D-Space
      ''' </summary>
      ''' <param name="PArray">Array ref that contains the coordinates of a 2D-Vector</param>
      ''' <remarks></remarks>
      Public Sub New(ByVal PArray() As Double)
         ' Arrays with fewer than two elements leave the point at the origin, and elements after
         ' index 1 are ignored. PArray must not be Nothing, because reading Length on Nothing
         ' throws.
         Me.New() 'Sets values to 0,0
         If PArray.Length < 2 Then
         Else
            x = PArray(0)
            y = PArray(1)
         End If
      End Sub


      ''' <summary>
      ''' Copy-Constructor
      ''' </summary>
      ''' <param name="pPoint">The Point2D that must be copied</param>
      ''' <remarks></remarks>
      Public Sub New(ByVal pPoint As Point2D)
         ' A Nothing argument gives the origin instead of throwing.
         If pPoint Is Nothing Then
            x = 0.0
            y = 0.0
         Else
            x = pPoint.x
            y = pPoint.y
         End If
      End Sub


      '-------------------------------------------------------------------------
      ' SECTION: Properties
      '-------------------------------------------------------------------------

      ''' <summary>
      ''' Gets the Angle of a vector (Position Vector)
      ''' </summary>
      ''' <value>Angle in Rad</value>
      ''' <returns>Radiant value (Math.Atan(y/x))</returns>
      ''' <remarks></remarks>
      Public ReadOnly Property Angle() As Double
         Get
            ' Components within CompTolerance of zero are snapped to exactly zero, so vectors very
            ' close to an axis return the exact axis angle. The result lies in 0 ... 2pi, and the
            ' zero vector returns 0.
            Dim x1, y1 As Double
            x1 = x : y1 = y
            If System.Math.Abs(x1) < CompTolerance Then x1 = 0.0
            If System.Math.Abs(y1) < CompTolerance Then y1 = 0.0

            If x1 = 0.0 And y1 = 0.0 Then
               Angle = 0.0
               Exit Property
            End If

            ' On the y axis Atan(y/x) cannot be used. Up is pi/2 and down is 3pi/2.
            If x1 = 0.0 Then
               Angle = System.Math.PI / 2
               If y1 < 0.0 Then Angle = Angle + System.Math.PI
            Else
               If y1 = 0.0 Then
                  Angle = 0.0
                  If x1 < 0.0 Then Angle = System.Math.PI
               Else
                  ' Atan gives -pi/2 ... pi/2. The first correction moves the value into 0 ... pi
                  ' and the second into pi ... 2pi for the lower half. Examples: (1,-1) gives
                  ' -pi/4, then 3pi/4, then 7pi/4. (-1,-1) gives pi/4, then 5pi/4.
                  Angle = System.Math.Atan(y1 / x1)
                  If Angle < 0.0 Then Angle = Angle + System.Math.PI
                  If y1 < 0.0 Then Angle = Angle + System.Math.PI
               End If
            End If
         End Get
      End Property

      '-------------------------------------------------------------------------
      ' SECTION: Methods
      '-------------------------------------------------------------------------

      ''' <summary>
      ''' Copies a Point
      ''' </summary>
      ''' <param name="Pin">The point that will be copied</param>
      ''' <remarks></remarks>
      Public Sub copy(ByVal Pin As Point2D)
         ' Pin must not be Nothing. Unlike the copy constructor, this method does not check for
         ' it.
         x = Pin.x
         y = Pin.y
      End Sub

      ''' <summary>
      ''' To String
      ''' </summary>
      ''' <returns>A string that represents the 2D-Point: "{x:y}"</returns>
      ''' <remarks></remarks>
      Public Overrides Function ToString() As String
            ' x.ToString() uses the current culture, so the decimal separator can be a comma.
            Return "{" & x.ToString() & ":" & y.ToString() & "}"
      End Function

      ''' <summary>
      ''' To String with the given formatting
      ''' </summary>
      ''' <returns>A string that represents the 2D-Point: "{x:y}"</returns>
      ''' <remarks></remarks>
      Public Function ToStringFormat(ByVal Format As String) As String
            Return "{" & x.ToString(Format) & ":" & y.ToString(Format) & "}"
      End Function

      '-------------------------------------------------------------------------
      ' methods for vectors


      ''' <summary>
      ''' Returns the squared length (euclidean norm) of the vector
      ''' </summary>
      ''' <returns>The squared length of the vector</returns>
      ''' <remarks>'Use this for comparing 2 distances...</remarks>
      Public Function SquaredLength() As Double
         ' The square root is skipped, so comparing squared lengths keeps the order of the lengths
         ' at lower cost. Example: (3,4) gives 25.
         Return x * x + y * y 'Use this for comparing 2 distances...
      End Function

      ''' <summary>
      ''' Returns the length (euclidean norm) of the vector
      ''' </summary>
      ''' <returns>The length of the vector</returns>
      ''' <remarks></remarks>
      Public Function Length() As Double
         Return System.Math.Sqrt(x * x + y * y)
      End Function


      ''' <summary>
      ''' Returns the perpendicular vector (90 deg rotated vector)
      ''' </summary>
      ''' <returns>The perpendicular vector</returns>
      ''' <remarks>Does NOT normalize this vector </remarks>
      Public Function Perpendicular() As Point2D
         Perpendicular = New Point2D(-y, x)
      End Function


      ''' <summary>
      ''' Returns the normalized vector by returning a copy
      ''' </summary>
      ''' <returns>Normalized Vector</returns>
      ''' <remarks></remarks>
      Public Function Normalize() As Point2D
         Dim l As Double
         l = Length()
         ' The zero vector is returned as an unchanged copy instead of dividing by zero. The test
         ' is exact, so a very short non-zero vector is still normalized.
         If l <> 0.0 Then
            Normalize = New Point2D(x / l, y / l)
         Else
            Normalize = New Point2D(Me)
         End If
      End Function


      ''' <summary>
      ''' Normalizes this vector (no copy)
      ''' </summary>
      ''' <remarks>Once the vector has been normalized, its length equals 1.0, 
      ''' and this vector is called a unit vector. </remarks>
      Public Sub NormalizeMe()
         Dim l As Double
         l = Length()
         ' The zero vector stays unchanged. Every other vector ends with length 1.
         If l <> 0.0 Then
            x = x / l
            y = y / l
         End If
      End Sub

      ''' <summary>
      ''' Returns the vector scaled to the new lenght by returning a copy
      ''' </summary>
      ''' <param name="Newlen">The new length for the vector</param>
      ''' <returns>The resulting vector</returns>
      ''' <remarks></remarks>
      Public Function Scale(ByRef Newlen As Double) As Point2D
         ' Newlen is passed ByRef but is never assigned. A negative value reverses the direction.
         ' Example: (3,4) scaled to 10 gives (6,8). The zero vector comes back as a copy.
         Dim l As Double
         l = Length()
         If l <> 0.0 Then
            Scale = New Point2D(Newlen * x / l, Newlen * y / l)
         Else
            Scale = New Point2D(Me)
         End If
      End Function

      ''' <summary>
      ''' Returns a linear interpolated Vector
      ''' </summary>
      ''' <param name="Hi">The vector to interpolate to</param>
      ''' <param name="alpha">The interpolation value in the range 0(this) ...  1.0(Hi) </param>
      ''' <returns> linear interpolated vector</returns>
      ''' <remarks></remarks>
      Public Function LinearInterpolatedVector(ByVal Hi As Point2D, ByVal alpha As Double) As Point2D
         ' alpha is not clamped. Values outside 0 ... 1 extrapolate beyond this point or beyond
         ' Hi. Example: (0,0) to (10,0) with alpha 1.5 gives (15,0).
         LinearInterpolatedVector = New Point2D(Me.x + (Hi.x - x) * alpha, Me.y + (Hi.y - y) * alpha)
      End Function

      ''' <summary>
      ''' Returns the distance between two vectors
      ''' </summary>
      ''' <param name="b">Vector b</param>
      ''' <returns>The distance</returns>
      ''' <remarks></remarks>
      Public Function DistanceBetweenPoints(ByRef b As Point2D) As Double
         Dim dx As Double = x - b.x
         Dim dy As Double = y - b.y
         Return System.Math.Sqrt(dx * dx + dy * dy)
      End Function


      ''' <summary>
      ''' Rotates a vector 
      ''' </summary>
      ''' <param name="alpha">Angle of rotation</param>
      ''' <returns>Rotated vector</returns>
      ''' <remarks></remarks>
      Public Function RotatePoint(ByRef alpha As Double) As Point2D
         ' Positive alpha in radians turns counter-clockwise with y pointing up. Example: (1,0)
         ' rotated by pi/2 gives about (0,1), where x is a rounding residue near 1E-16, not
         ' exactly 0.
         Dim sa As Double = System.Math.Sin(alpha)
         Dim ca As Double = System.Math.Cos(alpha)
         RotatePoint = New Point2D(ca * x - sa * y, sa * x + ca * y)
      End Function

      ''' <summary>
      ''' Calculates the full angle to b and returns the angle in 0 ... 2pi
      ''' </summary>
      ''' <param name="p2">The 2nd point for angle calculation</param>
      ''' <returns>The angle in 0 ... 2pi</returns>
      ''' <remarks></remarks>
      Public Function LineAngle(ByRef p2 As Point2D) As Double
         ' Same rules as Angle, applied to the vector from this point to p2. Coincident points
         ' return 0.
         Dim dx As Double = p2.x - x
         Dim dy As Double = p2.y - y
         If System.Math.Abs(dx) < CompTolerance Then dx = 0.0
         If System.Math.Abs(dy) < CompTolerance Then dy = 0.0
         If dx = 0.0 And dy = 0.0 Then
            LineAngle = 0.0
            Exit Function
         End If

         If dx = 0.0 Then
            LineAngle = System.Math.PI / 2
            If dy < 0.0 Then LineAngle += System.Math.PI
         Else
            If dy = 0.0 Then
               LineAngle = 0.0
               If dx < 0.0 Then LineAngle = System.Math.PI
            Else
               LineAngle = System.Math.Atan(dy / dx)
               If LineAngle < 0.0 Then LineAngle += System.Math.PI
               If dy < 0.0 Then LineAngle += System.Math.PI
            End If
         End If
      End Function

      ''' <summary>
      ''' Specifies the position of a Pointer in comparison to a vector
      ''' </summary>
      ''' <param name="pTest">The Point to test</param>
      ''' <param name="alpha">The angle to the test vector in 0...2Pi measured from X-Axis</param>
      ''' <returns>Left, Right or On Line</returns>
      ''' <remarks></remarks>
      Public Function PointPositonToVectorAngle(ByRef pTest As Point2D, ByRef alpha As Double) As GeometryConstants.PointPositionLine
         ' Rotating by -alpha lays the test vector along the +x axis. The sign of y then gives the
         ' side: positive is left, negative is right, and anything inside CompTolerance counts as
         ' on the line. Example: this point at (0,0), alpha 0, pTest (1,2) gives y = 2, which is
         ' Left.
         Dim dVal As Double
         Dim test As Point2D = pTest - Me
         ' alpha fährt geganken Uhrzeigersinn in die Test Position
         dVal = test.RotatePoint(-alpha).y
         'On line
         If Math.MathExt.EqualWithTolerance(dVal, 0.0, CompTolerance) Then Return GeometryConstants.PointPositionLine.LineOn
         'Right
         If dVal < 0 Then Return GeometryConstants.PointPositionLine.LineRight
         'Left
         Return GeometryConstants.PointPositionLine.LineLeft
      End Function

      ''' <summary>
      ''' Returns the parameter "t" for the point "T"
      ''' </summary>
      ''' <param name="Q">point q</param>
      ''' <param name="R">Point R</param>
      ''' <returns>Parameter Value</returns>
      ''' <remarks>0 ...1 if val is in between Q and R</remarks>
      Public Function ParameterOfPointOnLineFromPointToPoint(ByRef Q As Point2D, ByRef R As Point2D) As Double
         Dim qr As Point2D = R - Q
         Dim den, valS, valQ, valR As Double
         Dim largerX As Boolean
         ' The coordinate with the larger change from Q to R is used, which avoids dividing by a
         ' near-zero component. On a tie, x is used. Only this one coordinate is tested, so the
         ' point is not checked for lying on the line.
         largerX = System.Math.Abs(qr.x) >= System.Math.Abs(qr.y)
         If largerX Then
            valS = x
            valQ = Q.x
            valR = R.x
            den = qr.x
         Else
            valS = Me.y
            valQ = Q.y
            valR = R.y
            den = qr.y
         End If
         ' For an increasing coordinate, -1 means the point is before Q, -2 means it is beyond R,
         ' and otherwise the result is the fraction of the way. Example: Q (0,0), R (10,2) and
         ' this point's x = 4 give 0.4.
         If den > 0 Then
            If valS - valQ >= 0 And valR - valS >= 0 Then
               Return (valS - valQ) / den
            ElseIf valS - valQ < 0 Then
               Return -1.0
            Else
               Return -2.0
            End If
         Else
            If valS - valR >= 0 And valQ - valS >= 0 Then
               Return (valS - valQ) / den
            ElseIf valR - valS < 0 Then
               Return -1.0
            Else
               Return -2.0
            End If
         End If
      End Function

      ''' <summary>
      ''' Specifies the position of a point in comparison to a vector
      ''' </summary>
      ''' <param name="pTest">The point to test</param>
      ''' <param name="b">Second point for vector or line</param>
      ''' <returns>Left, Right or On Line</returns>
      ''' <remarks>Vector is from Me to the second point</remarks>
      Public Function PointPositonToVectorPoint(ByRef pTest As Point2D, ByRef b As Point2D) As GeometryConstants.PointPositionLine
         ' If b coincides with this point, LineAngle returns 0, so the test runs against the +x
         ' direction.
         Dim alpha As Double = LineAngle(b)
         Return PointPositonToVectorAngle(pTest, alpha)

      End Function

      ''' <summary>
      ''' Specifies the position of a point in comparison to a circle
      ''' </summary>
      ''' <param name="pTest">The point to test</param>
      ''' <param name="dRad">Radius of the circle</param>
      ''' <returns>Inside, Outside or On Line</returns>
      ''' <remarks>Center of the circle is "Me"</remarks>
      Public Function PointPositionToCircle(ByRef pTest As Point2D, ByVal dRad As Double) As GeometryConstants.PointPositionCircle
         ' Distance from the centre minus the radius. The sign decides inside or outside, and a
         ' band of CompTolerance around the circle counts as on it.
         Dim dVal As Double = (pTest - Me).Length - dRad
         'On circle
         If Math.MathExt.EqualWithTolerance(dVal, 0.0, CompTolerance) Then Return GeometryConstants.PointPositionCircle.CircleOn
         'Inside circle
         If dVal < 0 Then Return GeometryConstants.PointPositionCircle.CircleInside
         'Outside circle
         Return GeometryConstants.PointPositionCircle.CircleOutside
      End Function

      '-------------------------------------------------------------------------
      ' SECTION: Operators
      '-------------------------------------------------------------------------
      '-------------------------------------------------------------------------
      ' Unary Minus

      ''' <summary>
      ''' Unary Minus - Inverts a vector
      ''' </summary>
      ''' <param name="pPoint">The vector that will be inverted</param>
      ''' <returns>The inverted vector</returns>
      ''' <remarks></remarks>
      Public Shared Operator -(ByVal pPoint As Point2D) As Point2D
         Return New Point2D(-pPoint.x, -pPoint.y)
      End Operator


      '-------------------------------------------------------------------------
      ' Comparison
      ' Result boolean depends on all three
      ' Is that useful??? 
      ''' <summary>
      ''' Compares 2 points including the Tolerance value
      ''' </summary>
      ''' <param name="a">first 2D-Point</param>
      ''' <param name="b">second 2D-Point</param>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Public Shared Operator =(ByVal a As Point2D, ByVal b As Point2D) As Boolean
         'Difference of coordinates must be lower than CompTolerance
         Return (System.Math.Abs(a.x - b.x) <= CompTolerance) And (System.Math.Abs(a.y - b.y) <= CompTolerance)
      End Operator


      ''' <summary>
      ''' Compares two points including the Tolerance value
      ''' </summary>
      ''' <param name="a">First 2D-Point</param>
      ''' <param name="b">Second 2D-Point</param>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Public Shared Operator <>(ByVal a As Point2D, ByVal b As Point2D) As Boolean
         'Difference of coordinates must be higher than CompTolerance
         Return Not (a = b)
      End Operator


      '-------------------------------------------------------------------------
      ' Addition - üblich für Punkte multiplikation ist Vektoraddition
      ' Allerdings: gibts Anwendung in diesem Mathelib?
      ''' <summary>
      ''' Addition of Point2D
      ''' </summary>
      ''' <param name="a">First 2D-Point</param>
      ''' <param name="b">Second 2D-Point</param>
      ''' <returns>Vector2D addition</returns>
      ''' <remarks>Standard: Vectoraddition</remarks>
      Public Shared Operator +(ByVal a As Point2D, ByVal b As Point2D) As Point2D
         Return New Point2D(a.x + b.x, a.y + b.y)
      End Operator


      '-------------------------------------------------------------------------
      ' Subtraction 

      ''' <summary>
      ''' Subtration of Point2D
      ''' </summary>
      ''' <param name="a">First 2D-Point</param>
      ''' <param name="b">Second 2D-Point</param>
      ''' <returns>Vector2D subtraction</returns>
      ''' <remarks>Standard: Vector subtraction </remarks>
      Public Shared Operator -(ByVal a As Point2D, ByVal b As Point2D) As Point2D
         Return New Point2D(a.x - b.x, a.y - b.y)
      End Operator


      '-------------------------------------------------------------------------
      ' Scalar Multiplication * with double factor

      ''' <summary>
      ''' Scalar multiplication
      ''' </summary>
      ''' <param name="a">2D-Point</param>
      ''' <param name="Factor">Double factor for multiplication</param>
      ''' <returns>Vector2D multiplied by scalar value</returns>
      ''' <remarks></remarks>
      Public Shared Operator *(ByVal a As Point2D, ByVal Factor As Double) As Point2D
         Return New Point2D(Factor * a.x, Factor * a.y)
      End Operator


      '-------------------------------------------------------------------------
      ' Dot Product

      ''' <summary>
      ''' Dot Product
      ''' </summary>
      ''' <param name="a">First 2D-Point</param>
      ''' <param name="b">Second 2D-Point</param>
      ''' <returns>Dot (scalar) product of two Points2Ds</returns>
      ''' <remarks></remarks>
      Public Shared Operator *(ByVal a As Point2D, ByVal b As Point2D) As Double
         ' Zero for perpendicular vectors. Example: (1,2)*(3,4) gives 11.
         Return a.x * b.x + a.y * b.y
      End Operator


      '-------------------------------------------------------------------------
      ' matrix multiplication
      ' returns transformed point

      ''' <summary>
      ''' Matrix multiplication returns transformed point
      ''' </summary>
      ''' <param name="a">2D-Point</param>
      ''' <param name="m">2D-Matrix</param>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Public Shared Operator *(ByVal a As Point2D, ByVal m As Matrix2D) As Point2D
         Return a.MulPointByMatrix(m)
      End Operator

   End Class 'Point2D

End Namespace 'VALRETIA.Framework.Geometry
