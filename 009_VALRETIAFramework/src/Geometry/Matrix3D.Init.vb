Namespace Geometry
    Partial Public Class Matrix3D
        ' Initialisers, equality and the Gauss-Jordan solver that the constructors, Invert and the
        ' <> operator call. Points are row vectors in homogeneous coordinates: p' = p * M, so
        ' Element(3, 0..2) holds the translation.

        Public Sub InitToTranslate(ByVal Xoffset As Double, ByVal Yoffset As Double, ByVal Zoffset As Double)
            InitToIdentity()
            _Matrix(3, 0) = Xoffset
            _Matrix(3, 1) = Yoffset
            _Matrix(3, 2) = Zoffset
        End Sub

        Public Sub InitToRotateX(ByVal Angle As Double)
            InitToRotate(1, 2, Angle)
        End Sub

        Public Sub InitToRotateY(ByVal Angle As Double)
            InitToRotate(2, 0, Angle)
        End Sub

        Public Sub InitToRotateZ(ByVal Angle As Double)
            InitToRotate(0, 1, Angle)
        End Sub

        ' Counter-clockwise rotation by Angle (radians) in the plane of axes a and b.
        Private Sub InitToRotate(ByVal a As Short, ByVal b As Short, ByVal Angle As Double)
            InitToIdentity()
            _Matrix(a, a) = System.Math.Cos(Angle)
            _Matrix(a, b) = System.Math.Sin(Angle)
            _Matrix(b, a) = -System.Math.Sin(Angle)
            _Matrix(b, b) = System.Math.Cos(Angle)
        End Sub

        ''' <summary>Fills the matrix from 16 values, index c * 4 + r.</summary>
        Public Sub FromArray(ByVal Arr() As Double)
            For c As Short = 0 To 3
                For r As Short = 0 To 3
                    _Matrix(c, r) = Arr(c * 4 + r)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Gauss-Jordan elimination with partial pivoting on the first n rows: solves A * X = B and
        ''' leaves X in B (B = identity gives the inverse). A is not changed. False when A is
        ''' singular.
        ''' </summary>
        Public Shared Function Gauss(ByVal n As Integer, ByVal A As Matrix3D, ByVal B As Matrix3D) As Boolean
            Dim m(,) As Double = CType(A._Matrix.Clone(), Double(,))
            Dim x(,) As Double = B._Matrix
            For col As Integer = 0 To n - 1
                Dim pivot As Integer = col
                For row As Integer = col + 1 To n - 1
                    If System.Math.Abs(m(row, col)) > System.Math.Abs(m(pivot, col)) Then pivot = row
                Next
                If System.Math.Abs(m(pivot, col)) < 0.000000000001 Then Return False
                For k As Integer = 0 To n - 1
                    Dim t As Double = m(col, k) : m(col, k) = m(pivot, k) : m(pivot, k) = t
                    t = x(col, k) : x(col, k) = x(pivot, k) : x(pivot, k) = t
                Next
                Dim d As Double = m(col, col)
                For k As Integer = 0 To n - 1
                    m(col, k) /= d
                    x(col, k) /= d
                Next
                For row As Integer = 0 To n - 1
                    If row <> col Then
                        Dim f As Double = m(row, col)
                        For k As Integer = 0 To n - 1
                            m(row, k) -= f * m(col, k)
                            x(row, k) -= f * x(col, k)
                        Next
                    End If
                Next
            Next
            Return True
        End Function

        Public Shared Operator =(ByVal a As Matrix3D, ByVal b As Matrix3D) As Boolean
            If a Is Nothing OrElse b Is Nothing Then Return a Is b
            For c As Short = 0 To 3
                For r As Short = 0 To 3
                    If a._Matrix(c, r) <> b._Matrix(c, r) Then Return False
                Next
            Next
            Return True
        End Operator
    End Class
End Namespace
