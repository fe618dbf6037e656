' Keeps a 4 by 4 grid of doubles that always starts as all zeros and is then filled by the InitTo
' helper or FromArray that the chosen constructor calls. Elements are read and written through the
' default Element property, with the first index printed as the column. The product operator
' builds a new matrix from two operands. Invert hands the matrix to Gauss together with an
' identity matrix. Both string forms print the values grouped by the second index.
Option Explicit On
Option Strict On
Option Infer Off
Imports System

Namespace Geometry

   Partial Public Class Matrix3D
      Inherits GeometryBase

      ''' <summary>
      ''' Chooses whether the rotation constructor calls InitToRotateX, InitToRotateY or
      ''' InitToRotateZ.
      ''' </summary>
      Enum Matrix3DRotationAxis
         XAxis
         YAxis
         ZAxis
      End Enum

      ''' <summary>
      ''' Matrix 3 D Data access by property to avoid direct access
      ''' </summary>
      ''' <remarks></remarks>
      Private _Matrix(,) As Double


      '-------------------------------------------------------------------------
      'constructors

      Public Sub New()
         ' initialize as 0 matrix, not identity!
         ReDim _Matrix(3, 3)
      End Sub


      ''' <summary>
      ''' With Identity False the result is the same zero matrix as the parameterless constructor.
      ''' </summary>
      Public Sub New(ByVal Identity As Boolean)
         Me.New() '0 Matrix
         If Identity Then InitToIdentity()
      End Sub


      Public Sub New(ByVal Xoffset As Double, ByVal Yoffset As Double, ByVal Zoffset As Double)
         Me.New() ' 0 Matrix
         InitToTranslate(Xoffset, Yoffset, Zoffset)

      End Sub


      Public Sub New(ByVal Axis As Matrix3DRotationAxis, ByVal Angle As Double)
         Me.New() '0 Matrix
         ' A value outside the three enum members matches no Case, so the matrix stays all zeros.
         Select Case Axis
            Case Matrix3DRotationAxis.XAxis
               InitToRotateX(Angle)
            Case Matrix3DRotationAxis.YAxis
               InitToRotateY(Angle)
            Case Matrix3DRotationAxis.ZAxis
               InitToRotateZ(Angle)
         End Select

      End Sub


      Public Sub New(ByVal Arr() As Double)
         ' ReDim (3, 3) gives indexes 0 to 3 in each dimension, so sixteen zero elements exist
         ' before FromArray fills them.
         ReDim _Matrix(3, 3)
         FromArray(Arr)
      End Sub


      '-------------------------------------------------------------------------
      ' properties

      Default Public Property Element(ByVal c As Short, ByVal r As Short) As Double
         Get
            ' Both indexes must lie in 0 to 3; reading outside throws, while the setter below
            ' ignores such a write without raising an error.
            If (c >= 0 And c <= 3 And r >= 0 And r <= 3) Then
               Return _Matrix(c, r)
            Else
               Throw New ArgumentOutOfRangeException
            End If
         End Get
         Set(ByVal Value As Double)
            If (c >= 0 And c <= 3 And r >= 0 And r <= 3) Then
               _Matrix(c, r) = Value
            End If
         End Set
      End Property


      '-------------------------------------------------------------------------
      ' methods

      Public Sub InitToIdentity()
         Dim c, r As Short
         For c = 0 To 3
            For r = 0 To 3
               If c = r Then
                  _Matrix(c, r) = 1.0
               Else
                  _Matrix(c, r) = 0.0
               End If
            Next r
         Next c
      End Sub


      Public Overrides Function ToString() As String
         Dim c, r As Short
         Dim sVal As String
         sVal = "{"
         ' Each inner brace holds _Matrix(0, r) to _Matrix(3, r), giving
         ' {{a:b:c:d}{...}{...}{...}} with no separator between the four groups.
         For r = 0 To 3
            sVal &= "{"
            For c = 0 To 3
               sVal &= _Matrix(c, r).ToString()
               If c < 3 Then sVal &= ":"
            Next
            sVal &= "}"
         Next
         sVal &= "}"
         Return sVal
      End Function


      Public Function ToStringFormat(ByVal Format As String, ByVal Multiline As Boolean) As String
         Dim c, r As Short
         Dim sVal As New System.Text.StringBuilder
         If Multiline Then
            sVal = New System.Text.StringBuilder
            'Get maximum element length
            Dim i As Integer = 0
            ' Column width is the longest formatted element plus one; for example, a longest text
            ' of "-12.50" gives 7, so "1.00" is followed by 3 spaces and the columns line up.
            For r = 0 To 3
               For c = 0 To 3
                  If _Matrix(c, r).ToString(Format).Length > i Then i = _Matrix(c, r).ToString(Format).Length
               Next
            Next
            i += 1 'Minimum one space between elements
            For r = 0 To 3
               For c = 0 To 3
                  Dim sElement As String = _Matrix(c, r).ToString(Format)
                  sVal.Append(sElement)
                  sVal.Append(" "c, i - sElement.Length)
               Next
               sVal.AppendLine()
            Next
            Return sVal.ToString()
         Else

            ' The single-line form has the same layout as ToString but applies Format to each
            ' element.
            sVal.Append("{")
            For r = 0 To 3
               sVal.Append("{")
               For c = 0 To 3
                  sVal.Append(_Matrix(c, r).ToString(Format))
                  If c < 3 Then sVal.Append(":")
               Next
               sVal.Append("}")
            Next
            sVal.Append("}")
            Return sVal.ToString()
         End If
      End Function

      Public Function Invert() As Matrix3D
         ' mCopy starts as the identity and is returned as Gauss leaves it when Gauss returns
         ' True; otherwise the result is Nothing, so callers must check for Nothing.
         Dim mCopy As New Matrix3D(True)
         If Gauss(4, Me, mCopy) Then
            Return mCopy

         End If
         Return Nothing


      End Function

      '-------------------------------------------------------------------------
      'operators
      Public Shared Operator <>(ByVal a As Matrix3D, ByVal b As Matrix3D) As Boolean
         ' Inequality is defined through the = operator of the partial class, so the two operators
         ' always give opposite results.
         Return Not a = b
      End Operator


      '-------------------------------------------------------------------------
      ' matrix/matrix product

      Public Shared Operator *(ByVal a As Matrix3D, ByVal b As Matrix3D) As Matrix3D
         Dim c, r, i As Short
         Dim erg As New Matrix3D

         For r = 0 To 3
            For c = 0 To 3
               ' Each sum runs over the second index of a and the first index of b and starts at
               ' zero; neither operand is changed.
               erg._Matrix(r, c) = 0.0
               For i = 0 To 3
                  erg._Matrix(r, c) += a._Matrix(r, i) * b._Matrix(i, c)
               Next i
            Next c
         Next r

         Return erg
      End Operator

      '-------------------------------------------------------------------------

   End Class
End Namespace
