' Base for the geometry classes: it holds one shared distance tolerance for every derived shape
' and a zero test against it, so changing the tolerance changes how all shapes compare
' coordinates.
Option Explicit On
Imports System.Math
Imports VALRETIA.Framework.Math
Namespace Geometry
    Public MustInherit Class GeometryBase
        Friend Sub New()

        End Sub

#Region "Shared Variables"
        ''' <summary>
        ''' The global definition for distances tolerance
        ''' </summary>
        Private Shared _CompTolerance As Double = 0.0000001
#End Region

#Region "Shared properties"
        ''' <summary>
        ''' The global definition for distances tolerance
        ''' </summary>
        Public Shared Property CompTolerance() As Double
            Get
                Return _CompTolerance
            End Get
            Set(ByVal Value As Double)
                ' A zero value resets the tolerance to its initial 1e-7, and a negative value is
                ' stored by its magnitude, so setting -0.001 stores 0.001 and the tolerance stays
                ' positive.
                If Value = 0 Then
                    _CompTolerance = 1.0E-07
                Else
                    _CompTolerance = Abs(Value)
                End If
            End Set
        End Property
#End Region

#Region "Shared functions"
        Friend Shared Function IsZero(ByVal x As Double)
            Return System.Math.Abs(x) < _CompTolerance
        End Function

#End Region

    End Class
End Namespace
