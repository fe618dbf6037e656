Option Explicit On
Imports VALRETIA.Framework.Math
Namespace Geometry
    ''' <summary>
    ''' A circle held as a center point and a radius. The center is copied on every read and write,
    ''' so callers never share it.
    ''' </summary>
    Public Class Circle2D
        Inherits GeometryBase

#Region "Attributes"
        ' Center point of the circle
        Private C As Point2D
        ' Radius of the circle
        Private r As Double
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Creates a circle with the center in the origin of coordinates
        ''' </summary>
        Sub New()
            ' The default circle is the unit circle at the origin.
            C = New Point2D(0, 0)
            r = 1.0
        End Sub
        ''' <summary>
        ''' Create a circle as a copy of another circle
        ''' </summary>
        ''' <param name="cCircle">Source</param>
        Sub New(ByVal cCircle As Circle2D)
            ' Create a circle as a copy of the parameter circle
            C = New Point2D(cCircle.C)
            r = cCircle.r
        End Sub
        ''' <summary>
        ''' Create a circle with a defined center and radius
        ''' </summary>
        ''' <param name="P">Center point</param>
        ''' <param name="Rad">Radius</param>
        Sub New(ByVal P As Point2D, ByVal Rad As Double)
            ' Create a circle with the center as the point P 
            ' and with radius specified by Rad
            C = New Point2D(P)
            ' The radius is stored as given. Only the Radius setter takes the absolute value.
            r = Rad
        End Sub
        ''' <summary>
        ''' Create a circle with a defined center and radius
        ''' </summary>
        ''' <param name="x">x coordinate of the center point</param>
        ''' <param name="y">y coordinate of the center point</param>
        ''' <param name="Rad">Radius</param>
        Sub New(ByVal x As Double, ByVal y As Double, ByVal Rad As Double)
            ' Create a circle with the center defined by Point(x,y) 
            ' and with radius specified by Rad
            C = New Point2D(x, y)
            r = Rad
        End Sub
#End Region

#Region "Properties"
        Public Property Center() As Point2D
            Get
                ' A copy is returned, so changing the result does not move the circle.
                Return New Point2D(C)
            End Get
            Set(ByVal Value As Point2D)
                ' Coordinates are copied into the existing center, so the circle does not keep a
                ' reference to Value.
                C.x = Value.x
                C.y = Value.y
            End Set
        End Property
        Property Radius() As Double
            Get
                Return r
            End Get
            Set(ByVal Value As Double)
                'Always positive number
                r = System.Math.Abs(Value)
            End Set
        End Property
#End Region

#Region "Functions"
        ''' <summary>
        ''' Creates a copy of a circle
        ''' </summary>
        ''' <param name="cCircle">Source</param>
        Sub copy(ByVal cCircle As Circle2D)
            ' Create a circle as a copy of the parameter circle
            C = New Point2D(cCircle.C)
            r = cCircle.r
        End Sub
#End Region

#Region "Operator and override functions"
        Public Overrides Function ToString() As String
            Return "{C:" & C.ToString & "R:" & r.ToString & "}"
        End Function
        Public Function ToStringFormat(ByVal Format As String) As String
            Return "{C:" & C.ToStringFormat(Format) & "R:" & r.ToString(Format) & "}"
        End Function
        Overloads Function PointIsInside(ByRef Px As Point2D) As GeometryConstants.PointPositionCircle
            Dim value As Double
            ' This is the signed distance from the circle line. For center (0,0) and radius 2,
            ' point (3,0) gives 1, which is outside, and (1,0) gives -1, which is inside.
            value = (Px - C).Length() - Radius
            ' Values within CompTolerance of the circle line count as on it. This check runs
            ' before the sign test.
            If System.Math.Abs(value) < CompTolerance Then
                Return GeometryConstants.PointPositionCircle.CircleOn
            ElseIf value < 0 Then
                Return GeometryConstants.PointPositionCircle.CircleInside
            Else
                Return GeometryConstants.PointPositionCircle.CircleOutside
            End If
        End Function

        Public Overloads Shared Operator =(ByVal a As Circle2D, ByVal b As Circle2D) As Boolean
            ' Radii equal within CompTolerance, inclusive, count as the same. Centers are compared
            ' with the Point2D = operator.
            Return (a.Center = b.Center And System.Math.Abs(a.Radius - b.Radius) <= CompTolerance)
        End Operator
        Public Overloads Shared Operator <>(ByVal a As Circle2D, ByVal b As Circle2D) As Boolean
            ' This is written out instead of negating =, so it must be kept in step with = when
            ' either changes.
            Return (a.Center <> b.Center Or System.Math.Abs(a.Radius - b.Radius) > CompTolerance)
        End Operator
#End Region

    End Class
End Namespace
