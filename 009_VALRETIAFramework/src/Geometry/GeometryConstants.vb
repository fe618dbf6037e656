' Declares a shared numeric constant and two byte enums, numbered from 1, naming a point's
' position against a circle or line.
Namespace Geometry
Public Module GeometryConstants
    Public Const DEF_TOL As Double = 0.0000001

    Public Enum PointPositionCircle As Byte
        CircleInside = 1
        CircleOutside
        CircleOn
    End Enum
    Public Enum PointPositionLine As Byte
        LineLeft = 1
        LineRight
        LineOn
    End Enum
End Module
End Namespace
