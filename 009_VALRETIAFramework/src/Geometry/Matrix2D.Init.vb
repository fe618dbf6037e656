Namespace Geometry
    Partial Public Class Matrix2D
        ' Initialisers and equality that the constructors and the <> operator call. Points are row
        ' vectors in homogeneous coordinates: p' = p * M, so Element(2, 0) and Element(2, 1) hold
        ' the translation.

        Public Sub InitToIdentity()
            For c As Short = 0 To 2
                For r As Short = 0 To 2
                    _Matrix(c, r) = If(c = r, 1.0, 0.0)
                Next
            Next
        End Sub

        Public Sub InitToTranslate(ByVal Xoffset As Double, ByVal Yoffset As Double)
            InitToIdentity()
            _Matrix(2, 0) = Xoffset
            _Matrix(2, 1) = Yoffset
        End Sub

        ''' <summary>Counter-clockwise rotation about the origin by Angle (radians).</summary>
        Public Sub InitToRotate(ByVal Angle As Double)
            InitToIdentity()
            _Matrix(0, 0) = System.Math.Cos(Angle)
            _Matrix(0, 1) = System.Math.Sin(Angle)
            _Matrix(1, 0) = -System.Math.Sin(Angle)
            _Matrix(1, 1) = System.Math.Cos(Angle)
        End Sub

        ''' <summary>Fills the matrix from 9 values, index c * 3 + r.</summary>
        Public Sub FromArray(ByVal Arr() As Double)
            For c As Short = 0 To 2
                For r As Short = 0 To 2
                    _Matrix(c, r) = Arr(c * 3 + r)
                Next
            Next
        End Sub

        Public Shared Operator =(ByVal a As Matrix2D, ByVal b As Matrix2D) As Boolean
            If a Is Nothing OrElse b Is Nothing Then Return a Is b
            For c As Short = 0 To 2
                For r As Short = 0 To 2
                    If a._Matrix(c, r) <> b._Matrix(c, r) Then Return False
                Next
            Next
            Return True
        End Operator
    End Class
End Namespace
