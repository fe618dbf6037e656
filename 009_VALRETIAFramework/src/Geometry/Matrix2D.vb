' Holds a 3 by 3 matrix of doubles that can start as all zeros, as identity, as a translation, as
' a rotation or from an array. Each parameterised constructor first runs the empty constructor and
' then one init routine. The indexer reads and writes single cells, and the string functions print
' the cells row by row, either on one line or as padded text.
Option Explicit On
Imports System
Imports System.Text
Imports VALRETIA.Framework.Math
Namespace Geometry
    Partial Public Class Matrix2D
        Inherits GeometryBase
        ' A 2-dimensional matrix of double precision
        ' Contains only 2 values for the rotation (3 by 3 matrix)

#Region "Private variables"
        ''' <summary>
        ''' Bounds of 2 give indices 0 to 2 on each axis, so there are nine cells. The first index
        ''' is the column and the second the row. Every cell starts at zero.
        ''' </summary>
        Private _Matrix(2, 2) As Double

#End Region


#Region "Constructors"
        Public Sub New()
        End Sub

        ''' <summary>
        ''' When Identity is False, no init runs and every cell stays zero.
        ''' </summary>
        Sub New(ByVal Identity As Boolean)
            Me.New()
            If Identity = True Then
                InitToIdentity()
            End If
        End Sub

        Sub New(ByVal Xoffset As Double, ByVal Yoffset As Double)
            Me.New()
            ' Initiate a transformation matrix for moving
            InitToTranslate(Xoffset, Yoffset)
        End Sub

        Sub New(ByVal Angle As Double)
            Me.New()
            ' Initiate a transformation vector for rotating
            InitToRotate(Angle)
        End Sub

        Sub New(ByVal Arr() As Double)
            Me.New()
            ' Initiate the matrix from an array of doubles
            FromArray(Arr)
        End Sub


#End Region

#Region "Properties"
        ''' <summary>
        ''' The column comes first, then the row. Reading outside 0 to 2 throws
        ''' ArgumentOutOfRangeException, while writing outside that range changes nothing and raises
        ''' no error.
        ''' </summary>
        Default Public Property Element(ByVal c As Short, ByVal r As Short) As Double
            Get
                If (c >= 0 And c <= 2 And r >= 0 And r <= 2) Then
                    Return _Matrix(c, r)
                Else
                    Throw New ArgumentOutOfRangeException()
                End If

            End Get
            Set(ByVal Value As Double)
                If (c >= 0 And c <= 2 And r >= 0 And r <= 2) Then
                    _Matrix(c, r) = (Value)
                End If
            End Set
        End Property

#End Region

#Region "Functions"
        Overrides Function ToString() As String
            Dim rr, cc As Short
            Dim tstr As String = "{"
            ' The row is the outer loop, so _Matrix(1, 0) is printed second, inside the first
            ' braces.
            For rr = 0 To 2
                tstr = tstr & "{"
                For cc = 0 To 2
                    tstr = tstr & _Matrix(cc, rr).ToString
                    If cc < 2 Then tstr = tstr & ":"
                Next
                tstr = tstr & "}"
            Next
            tstr = tstr & "}"
            Return tstr
        End Function

        Function ToStringFormat(ByVal Format As String, ByVal Multiline As Boolean) As String
            Dim rr, cc As Short
            Dim sb As New System.Text.StringBuilder

            ' Multiline output has no braces or colons. Each row is a line, with cells padded to a
            ' common width so the columns line up.
            If Multiline Then
                sb = New System.Text.StringBuilder
                ' Find the length of the longest element
                Dim TL As Integer = 0
                ' This pass finds the widest formatted cell. For example, if the widest is
                ' "-12.50" (6 characters), TL becomes 7 after the increment, and "1.00" is
                ' followed by 3 spaces.
                For rr = 0 To 2
                    For cc = 0 To 2
                        If (_Matrix(cc, rr).ToString(Format).Length > TL) Then
                            TL = _Matrix(cc, rr).ToString(Format).Length
                        End If
                    Next
                Next
                ' Add the right padding
                TL += 1
                For rr = 0 To 2
                    For cc = 0 To 2
                        Dim tstr As String = _Matrix(cc, rr).ToString(Format)
                        sb.Append(tstr)
                        sb.Append(" "c, TL - tstr.Length)
                    Next
                    sb.AppendLine()
                Next
                Return sb.ToString
            Else
                sb.Append("{")
                For rr = 0 To 2
                    sb.Append("{")
                    For cc = 0 To 2
                        sb.Append(_Matrix(cc, rr).ToString(Format))
                        If cc < 2 Then sb.Append(":")
                    Next
                    sb.Append("}")
                Next
                sb.Append("}")
                Return sb.ToString
            End If
        End Function
#End Region

#Region "Overload Operators (Equal, Not Equal, Multiply, Concatenate, Add"
        ''' <summary>
        ''' This is the negation of the equality operator.
        ''' </summary>
        Public Shared Operator <>(ByVal a As Matrix2D, ByVal b As Matrix2D) As Boolean
            Return Not (a = b)
        End Operator
#End Region
    End Class
End Namespace
