Option Explicit On
Option Infer Off

Imports System


Namespace Geometry
   Partial Public Class Point3D
      Inherits GeometryBase

      ''' <summary>
      ''' The x coordinate of a 3D-Point (or 3D-Vector)
      ''' </summary>
      ''' <remarks></remarks>
      Public Property x As Double

      ''' <summary>
      ''' The y coordinate of a 3D-Point (or 3D-Vector)
      ''' </summary>
      ''' <remarks></remarks>
      Public Property y As Double

      ''' <summary>
      ''' The z coordinate of a 3D-Point (or 3D-Vector)
      ''' </summary>
      ''' <remarks></remarks>
      Public Property z As Double

      'constructors
      ''' <summary>
      ''' Constructor w/o parameters - Creates a null-point in 3D-Space
      ''' </summary>
      ''' <remarks></remarks>
      Public Sub New()
         x = 0.0
         y = 0.0
         z = 0.0
      End Sub


      ''' <summary>
      ''' Constructor with parameters - Creates a Point in 3D-Space
      ''' </summary>
      ''' <param name="dx">The x coordinate of a 3D-Point (or 3D-Vector)</param>
      ''' <param name="dy">The y coordinate of a 3D-Point (or 3D-Vector)</param>
      ''' <param name="dz">The z coordinate of a 3D-Point (or 3D-Vector)</param>
      ''' <remarks></remarks>
      Public Sub New(ByVal dx As Double, ByVal dy As Double, ByVal dz As Double)
         x = dx
         y = dy
         z = dz
      End Sub


      ''' <summary>
      ''' Constructor with parameters - Creates a Point in 3D-Space
      ''' </summary>
      ''' <param name="PArray">Array ref that contains the coordinates of a 3D-Vector</param>
      ''' <remarks></remarks>
      Public Sub New(ByVal PArray() As Double)
         ' Arrays with fewer than three elements leave the point at the origin, and elements after
         ' index 2 are ignored. PArray must not be Nothing.
         Me.New() 'Sets values to 0,0,0
         If PArray.Length < 3 Then
         Else
            x = PArray(0)
            y = PArray(1)
            z = PArray(2)
         End If

      End Sub

      ''' <summary>
      ''' Copy-Constructor
      ''' </summary>
      ''' <param name="pPoint">The Point3D that must be copied</param>
      ''' <remarks></remarks>
      Public Sub New(ByVal pPoint As Point3D)
         ' A Nothing argument gives the origin instead of throwing.
         If pPoint Is Nothing Then
            x = 0.0
            y = 0.0
            z = 0.0
         Else
            x = pPoint.x
            y = pPoint.y
            z = pPoint.z
         End If
      End Sub


      'methods
      ''' <summary>
      '''Copies a Point
      ''' </summary>
      ''' <param name="pPoint">The point that will be copied</param>
      Public Sub Copy(ByVal pPoint As Point3D)
         ' pPoint must not be Nothing. Unlike the copy constructor, this method does not check for
         ' it.
         x = pPoint.x
         y = pPoint.y
         z = pPoint.z
      End Sub

      Public Overrides Function ToString() As String
            ' The format is "{x:y:z}". The numbers use the current culture's decimal separator.
            Return "{" & x.ToString() & ":" & y.ToString() & ":" & z.ToString() & "}"
      End Function

      ''' <summary>
      ''' To String with the given formatting
      ''' </summary>
      ''' <returns>A string that represents the 3D-Point: "{x:y:z}"</returns>
      ''' <remarks></remarks>
      Public Function ToStringFormat(ByVal Format As String) As String
            Return "{" & x.ToString(Format) & ":" & y.ToString(Format) & ":" & z.ToString(Format) & "}"
      End Function

      ''' <summary>
      ''' Returns the vector scaled to the new lenght by returning a copy
      ''' </summary>
      ''' <param name="Newlen">The new length for the vector</param>
      ''' <returns>The resulting vector</returns>
      ''' <remarks></remarks>
      Public Function Scale(ByRef Newlen As Double) As Point3D
         ' Newlen is passed ByRef but is never assigned. Example: (0,3,4) scaled to 10 gives
         ' (0,6,8). The zero vector comes back as a copy.
         Dim l As Double
         l = Length()
         If l <> 0.0 Then
            Scale = New Point3D(Newlen * x / l, Newlen * y / l, Newlen * z / l)
         Else
            Scale = New Point3D(Me)
         End If
      End Function

      ''' <summary>
      ''' Returns a linear interpolated Vector
      ''' </summary>
      ''' <param name="Hi">The vector to interpolate to</param>
      ''' <param name="alpha">The interpolation value in the range 0(this) ...  1.0(Hi) </param>
      ''' <returns> linear interpolated vector</returns>
      ''' <remarks></remarks>
      Public Function LinearInterpolatedVector(ByVal Hi As Point3D, ByVal alpha As Double) As Point3D
         ' alpha is not clamped. Values outside 0 ... 1 extrapolate along the line through both
         ' points.
         Return New Point3D(Me.x + (Hi.x - x) * alpha, Me.y + (Hi.y - y) * alpha, Me.z + (Hi.z - z) * alpha)
      End Function

      ''' <summary>
      ''' Returns the distance between two vectors
      ''' </summary>
      ''' <param name="b">Vector b</param>
      ''' <returns>The distance</returns>
      ''' <remarks></remarks>
      Public Function Distance(ByVal b As Point3D) As Double
         ' This is the length of the difference vector, so the argument order does not matter.
         Return (Me - b).Length
      End Function


      ''' <summary>
      ''' Cross Product (only for 3D!)
      ''' </summary>
      ''' <param name="b">Vector for vector product</param>
      ''' <returns>Cross Product of two Point3D</returns>
      ''' <remarks></remarks>
      Public Function Cross(ByRef b As Point3D) As Point3D
         ' Right-handed cross product, so the order matters: a.Cross(b) = -(b.Cross(a)). Example:
         ' (1,0,0) cross (0,1,0) gives (0,0,1). The result is zero for parallel vectors.
         Return New Point3D(y * b.z - z * b.y, z * b.x - x * b.z, x * b.y - y * b.x)
      End Function


      ''' <summary>
      ''' Is this point collinear to the other two?
      ''' </summary>
      ''' <param name="p1">First point p1</param>
      ''' <param name="p2">Second point p2</param>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Public Function Collinear(ByVal p1 As Point3D, ByVal p2 As Point3D) As Boolean
         ' Both vectors start at p1 and p2 and end at this point. They are parallel exactly when
         ' the three points lie on one line. If any two of the points coincide, one vector is zero
         ' and the result is True.
         Dim vec1 As Point3D = Me - p1
         Dim vec2 As Point3D = Me - p2
         ' The components of the cross product grow with the lengths of both vectors. Whatever
         ' threshold IsZero applies is therefore met more easily by short vectors than by long
         ' ones.
         Dim vecR As Point3D = vec1.Cross(vec2)

         Return IsZero(vecR.x) And IsZero(vecR.y) And IsZero(vecR.z)
      End Function

      '-------------------------------------------------------------------------
      ' operators

      ''' <summary>
      ''' Unary Minus - Inverts a vector
      ''' </summary>
      ''' <param name="pPoint">The vector that will be inverted</param>
      ''' <returns>The inverted vector</returns>
      ''' <remarks></remarks>
      Public Shared Operator -(ByVal pPoint As Point3D) As Point3D
         Return New Point3D(-pPoint.x, -pPoint.y, -pPoint.z)
      End Operator


      ''' <summary>
      ''' Returns the normalized vector by returning a copy
      ''' </summary>
      ''' <returns>Normalized Vector</returns>
      ''' <remarks></remarks>
      Public Function Normalize() As Point3D
         Dim l As Double
         l = Length()
         ' The zero vector is returned as an unchanged copy instead of dividing by zero. The test
         ' is exact.
         If l <> 0.0 Then
            Normalize = New Point3D(x / l, y / l, z / l)
         Else
            Normalize = New Point3D(Me)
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
            z = z / l
         End If
      End Sub


      '-------------------------------------------------------------------------
      ' Returns True if Point is the Origin (or only 0 vector)

      ''' <summary>
      ''' Returns True if Point is the Origin (or only 0 vector)
      ''' </summary>
      ''' <returns>0-Vector(null) or Distinct</returns>
      ''' <remarks></remarks>
      Public Function IsOrigin() As Boolean
         ' _x, _y and _z are the backing fields generated for the auto-implemented properties, so
         ' renaming a property breaks this line.
         Return IsZero(_x) And IsZero(_y) And IsZero(_z)
      End Function


      '-------------------------------------------------------------------------
      ' returns the squared length (euclidean norm) of the vector

      ''' <summary>
      ''' Returns the squared length (euclidean norm) of the vector
      ''' </summary>
      ''' <returns>The squared length of the vector</returns>
      ''' <remarks>'Use this for comparing 2 distances...</remarks>
      Public Function SquaredLength() As Double
         ' Example: (1,2,2) gives 9, and Length then gives 3.
         Return x * x + y * y + z * z
      End Function


      '-------------------------------------------------------------------------
      ' returns the length (euclidean norm) of the vector

      ''' <summary>
      ''' Returns the length (euclidean norm) of the vector
      ''' </summary>
      ''' <returns>The length of the vector</returns>
      ''' <remarks></remarks>
      Public Function Length() As Double
         Return System.Math.Sqrt(SquaredLength())
      End Function


      '-------------------------------------------------------------------------
      '*** comparison
      ' result boolean depends on all three

      ''' <summary>
      ''' Compares 2 points including the Tolerance value
      ''' </summary>
      ''' <param name="a">First 3D-Point</param>
      ''' <param name="b">Second 3D-Point</param>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Public Shared Operator =(ByVal a As Point3D, ByVal b As Point3D) As Boolean
         ' Each coordinate is compared separately. The comparison is not transitive: a = b and b =
         ' c do not imply a = c.
         Return IsZero(a.x - b.x) And IsZero(a.y - b.y) And IsZero(a.z - b.z)
      End Operator


      ''' <summary>
      ''' Compares 2 points including the Tolerance value
      ''' </summary>
      ''' <param name="a">First 3D-Point</param>
      ''' <param name="b">Second 3D-Point</param>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Public Shared Operator <>(ByVal a As Point3D, ByVal b As Point3D) As Boolean
         Return Not (a = b)
      End Operator


      ''' <summary>
      ''' Addition of 3D-Points
      ''' </summary>
      ''' <param name="a">First 3D-Point</param>
      ''' <param name="b">Second 3D-Point</param>
      ''' <returns>Vector3D addition</returns>
      ''' <remarks></remarks>
      Public Shared Operator +(ByVal a As Point3D, ByVal b As Point3D) As Point3D
         Return New Point3D(a.x + b.x, a.y + b.y, a.z + b.z)
      End Operator


      ''' <summary>
      ''' Subtraction of 3D-points
      ''' </summary>
      ''' <param name="a">First 3D-Point</param>
      ''' <param name="b">Second 3D-Point</param>
      ''' <returns>Vector3D subtraction</returns>
      ''' <remarks></remarks>
      Public Shared Operator -(ByVal a As Point3D, ByVal b As Point3D) As Point3D
         Return New Point3D(a.x - b.x, a.y - b.y, a.z - b.z)
      End Operator


      ''' <summary>
      ''' Scalar multiplication
      ''' </summary>
      ''' <param name="a">3D-point</param>
      ''' <param name="Factor">Double value for multiplication</param>
      ''' <returns>Vector3D multiplied by scalar value</returns>
      ''' <remarks></remarks>
      Public Shared Operator *(ByVal a As Point3D, ByVal Factor As Double) As Point3D
         Return New Point3D(Factor * a.x, Factor * a.y, Factor * a.z)
      End Operator


      ''' <summary>
      ''' Dot Product
      ''' </summary>
      ''' <param name="a">First 3D-point</param>
      ''' <param name="b">Second 3D-point</param>
      ''' <returns>Dot (scalar) product of two 3D-points</returns>
      ''' <remarks></remarks>
      Public Shared Operator *(ByVal a As Point3D, ByVal b As Point3D) As Double
         Return a.x * b.x + a.y * b.y + a.z * b.z
      End Operator


      ''' <summary>
      ''' Matrix multiplication returns transformed point
      ''' </summary>
      ''' <param name="a">3D-point</param>
      ''' <param name="m">3D-Matrix</param>
      ''' <returns>Transformed Point3D</returns>
      ''' <remarks></remarks>
      Public Shared Operator *(ByVal a As Point3D, ByVal m As Matrix3D) As Point3D
         Return a.MulPointByMatrix(m)

      End Operator

   End Class 'Point3d
End Namespace 'VALRETIA.Framework.Geometry
