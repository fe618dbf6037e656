''' <summary>
''' These tests check the framework's geometry types. A 3D matrix times its inverse gives the
''' identity, and New Matrix3D() has no inverse. A 2D point is rotated and then moved. Two lines
''' meet unless they are parallel. A circle classes a point as on, inside or outside its edge, with
''' a small tolerance band.
''' </summary>
Public Class GeometryTests
    <Fact>
    Public Sub Matrix3DInvertsThroughGaussAndRefusesASingularMatrix()
        Dim m As Matrix3D = New Matrix3D(Matrix3D.Matrix3DRotationAxis.XAxis, 0.3) * New Matrix3D(1.0, -2.0, 5.0)
        Assert.True((m * m.Invert()).ToStringFormat("0.000000", False) = New Matrix3D(True).ToStringFormat("0.000000", False))
        Assert.Null(New Matrix3D().Invert())
    End Sub

    <Fact>
    Public Sub PointTimesMatrix2DRotatesThenMoves()
        ' Rotating (2, 1) by 90 degrees gives (-1, 2), and moving it by (3, 4) gives (2, 6).
        Dim p As Point2D = New Point2D(2, 1) * New Matrix2D(System.Math.PI / 2) * New Matrix2D(3.0, 4.0)
        Assert.Equal(2.0, p.x, 9)
        Assert.Equal(6.0, p.y, 9)
    End Sub

    <Fact>
    Public Sub LinesIntersectUnlessParallel()
        ' This line has slope 1/2 and meets x = 2 at (2, 2). The line through (0, 0) and (2, 1)
        ' has the same slope, so the second call returns False.
        Dim l As New Line2D(New Point2D(0, 1), New Point2D(4, 3))
        Dim x As Point2D = Nothing
        Assert.True(l.PointOfIntersectionLineLine(New Line2D(New Point2D(2, 0), New Point2D(2, 5)), x))
        Assert.True(x = New Point2D(2, 2))
        Assert.False(l.PointOfIntersectionLineLine(New Line2D(New Point2D(0, 0), New Point2D(2, 1)), x))
    End Sub

    <Fact>
    Public Sub CirclePositionHasAToleranceBand()
        Dim c As New Circle2D(1, 1, 2)
        Assert.Equal(GeometryConstants.PointPositionCircle.CircleOn, c.PointIsInside(New Point2D(3.00000001, 1)))
        Assert.Equal(GeometryConstants.PointPositionCircle.CircleInside, c.PointIsInside(New Point2D(2.9999, 1)))
        Assert.Equal(GeometryConstants.PointPositionCircle.CircleOutside, c.PointIsInside(New Point2D(3.0001, 1)))
    End Sub
End Class
