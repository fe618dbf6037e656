Namespace Geometry
    Partial Public Class Point2D
        ''' <summary>The point as a homogeneous row vector times m (see Matrix2D).</summary>
        Public Function MulPointByMatrix(ByVal m As Matrix2D) As Point2D
            Dim w As Double = x * m(0, 2) + y * m(1, 2) + m(2, 2)
            Dim p As New Point2D(x * m(0, 0) + y * m(1, 0) + m(2, 0), x * m(0, 1) + y * m(1, 1) + m(2, 1))
            If w <> 0.0 AndAlso w <> 1.0 Then p = New Point2D(p.x / w, p.y / w)
            Return p
        End Function
    End Class

    Partial Public Class Point3D
        ''' <summary>The point as a homogeneous row vector times m (see Matrix3D).</summary>
        Public Function MulPointByMatrix(ByVal m As Matrix3D) As Point3D
            Dim r(3) As Double
            For c As Short = 0 To 3
                r(c) = x * m(0, c) + y * m(1, c) + z * m(2, c) + m(3, c)
            Next
            If r(3) <> 0.0 AndAlso r(3) <> 1.0 Then Return New Point3D(r(0) / r(3), r(1) / r(3), r(2) / r(3))
            Return New Point3D(r(0), r(1), r(2))
        End Function
    End Class
End Namespace
