Friend Class TargetFile
  Private _TargetWriter As New FileWriter
  Private _LastFileError As String = ""
  Public Property Filename As String
  Public Property TempFileName As String

  Public ReadOnly Property TargetWriter() As FileWriter
    Get
      Return _TargetWriter
    End Get
  End Property

  Public ReadOnly Property LastFileError() As String
    Get
      Return _LastFileError
    End Get
  End Property

  ''' <summary>
  ''' Writes OutText to target file using TargetWriter
  ''' </summary>
  Public Sub WriteLine(ByVal OutText As String, _
                       ByVal Append As Boolean)
    ' Writes go to the temp file when one is set, so RenameToFinal can publish all output in one
    ' step.
    Dim _targetname As String
    ' Clear first so LastFileError describes this call only; a Nothing text returns with no error
    ' and writes nothing.
    _LastFileError = ""
    If OutText Is Nothing Then Return

    'get the proper name
    If TempFileName <> String.Empty Then
      _targetname = _TempFileName
    Else
      _targetname = _Filename
    End If

    ' Only the directory is checked; the writer creates the file itself.
    If Not IO.Directory.Exists(IO.Path.GetDirectoryName(_targetname)) Then
      _LastFileError = System.String.Format("Directory {0} does not exist", _
                                          IO.Path.GetDirectoryName(_targetname))
      Throw New IO.DirectoryNotFoundException(_LastFileError)
    End If

    'write to file
    _TargetWriter.WriteLineToFile(_targetname, OutText, Append)
  End Sub

  ''' <summary>
  ''' if TempFilename specified, moves Tempfile to target file name
  ''' </summary>
  Public Sub RenameToFinal()
    _LastFileError = ""
    'if neither target file nor temp file name specified, do nothing
    If (_TempFileName = "" And _Filename = "") Then Return
    'do we have an existing temp file that must be moved to target name
    If System.IO.File.Exists(_TempFileName) Then
      Try
        'move temp to target
        IO.File.Move(_TempFileName, _Filename)
      Catch ex As Exception
        _LastFileError = ex.Message
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Delete target file
  ''' </summary>
  Public Sub DeleteTarget()
    _LastFileError = ""
    If _Filename <> "" Then
      If IO.File.Exists(_Filename) Then
        Try
          IO.File.Delete(_Filename)
        Catch ex As Exception
          _LastFileError = ex.Message
        End Try
      End If
    End If
  End Sub

  ''' <summary>
  ''' Delete temp file (use only when ran into error)
  ''' </summary>
  Public Sub DeleteTemp()
    _LastFileError = ""
    ' A missing temp file is not an error, so this is harmless when nothing was written.
    If _TempFileName <> "" Then
      If IO.File.Exists(_TempFileName) Then
        Try
          IO.File.Delete(_TempFileName)
        Catch ex As Exception
          _LastFileError = ex.Message
        End Try
      End If
    End If
  End Sub


End Class
