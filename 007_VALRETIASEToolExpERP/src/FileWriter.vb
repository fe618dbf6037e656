' Writes one piece of text per call to a named file, adding a line ending and encoding it as
' chosen. Both constructors pass through the parameterless one, so the line ending is set to CR LF
' before any write; the encoding defaults to UTF8_NoBOM unless given.
Imports System.IO
Imports System.Text


''' <summary>
''' Manage file writing
''' </summary>
Friend Class FileWriter
  Private _WindowsLineEnd As Boolean
  ''' <summary>
  ''' Only the WindowsLineEnd setter assigns this, so it always holds vbCrLf or vbLf.
  ''' </summary>
  Private _LineEnd As String
  Private _OutEncoding As OutEncodings

  Public Enum OutEncodings
    UTF8_NoBOM = 0
    UTF8 = 1
    CP1252 = 2
  End Enum

  Public Sub New()
    WindowsLineEnd = True
  End Sub

  Public Sub New(ByVal OutEncoding As OutEncodings)
    Me.New()
    _OutEncoding = OutEncoding
  End Sub

  Public Property OutEncoding As OutEncodings
    Get
      Return _OutEncoding
    End Get
    Set(ByVal Value As OutEncodings)
      _OutEncoding = Value
    End Set
  End Property

  Public Property WindowsLineEnd() As Boolean
    Get
      Return _WindowsLineEnd
    End Get
    Set(ByVal value As Boolean)
      _WindowsLineEnd = value
      If value Then
        _LineEnd = vbCrLf
      Else
        _LineEnd = vbLf
      End If
    End Set
  End Property

  ''' <summary>
  ''' writes text to file
  ''' </summary>
  Public Sub WriteLineToFile(ByVal DataFileName As String, _
                             ByVal OutText As String, _
                             ByVal Append As Boolean)

    Dim FileEncoding As Encoding = Encoding.GetEncoding(1252)
    Try
      Select Case OutEncoding
        Case OutEncodings.UTF8_NoBOM
          FileEncoding = New System.Text.UTF8Encoding(False)
        Case OutEncodings.CP1252
          FileEncoding = Encoding.GetEncoding(1252)
        ' This encoding carries a byte order mark preamble, which is what sets it apart from
        ' UTF8_NoBOM.
        Case OutEncodings.UTF8
          FileEncoding = Encoding.GetEncoding("utf-8")
        Case Else
          FileEncoding = Encoding.GetEncoding("utf-8")
      End Select

      ' Each call opens, writes and closes the file. Append False replaces the file's content, and
      ' True adds to its end.
      My.Computer.FileSystem.WriteAllText(DataFileName, OutText & _LineEnd, Append, FileEncoding)

    Catch ex As Exception
      Throw
    End Try

  End Sub


End Class
