Imports System.IO


''' <summary>
''' Manages file outputs
''' </summary>
Friend Class FileOutput
    ''' <summary>
    ''' Keyed by the caller's key; each entry pairs a final file name with an optional temp name.
    ''' </summary>
    Private _OutFileList As Dictionary(Of String, TargetFile)
    Private _OverwriteExistingTargets As Boolean

    'Get the first Error message from files
    Public ReadOnly Property LastFileError() As String
        Get
            If _OutFileList.Count = 0 Then
                Return ""
            End If
            ' Returns the first non-empty error in dictionary enumeration order, which is not
            ' necessarily the latest error.
            For Each _file As KeyValuePair(Of String, TargetFile) In _OutFileList
                If _file.Value.LastFileError <> "" Then
                    Return _file.Value.LastFileError
                End If
            Next
            Return ""
        End Get
    End Property

   Public Property OverwriteExistingTargets() As Boolean
    Get
      Return _OverwriteExistingTargets
    End Get
    Set(ByVal value As Boolean)
      _OverwriteExistingTargets = value
    End Set
  End Property


  ''' <summary>
  ''' ToList builds a new list on every call, so changing it leaves the keyed collection untouched,
  ''' but the TargetFile objects are shared.
  ''' </summary>
  Public ReadOnly Property OutFiles() As List(Of TargetFile)
    Get
      Return _OutFileList.Values.ToList
    End Get
  End Property

  ''' <summary>
  ''' creates a new element in the file list with key and returns it
  ''' </summary>
  Public Function Add(ByVal Key As String, _
                      ByVal Filename As String, _
                      ByVal TempFileName As String)
    Dim _file As New TargetFile
    _file.Filename = Filename
    _file.TempFileName = TempFileName
    ' Dictionary.Add throws ArgumentException for a duplicate key, so each key can be added once
    ' only.
    _OutFileList.Add(Key, _file)

    Return _file
  End Function

  ''' <summary>
  ''' Get a file from the list with the specified key
  ''' </summary>
  Public Function GetFile(ByVal Key As String) As TargetFile
    ' Throws KeyNotFoundException when the key was never added.
    Return _OutFileList(Key)
  End Function

  ''' <summary>
  ''' Delete all temp files
  ''' </summary>
  Public Sub DeleteAllTempFiles()
    ' Each file clears its own error before deleting, so LastFileError afterwards reflects only
    ' this pass.
    For Each _file As KeyValuePair(Of String, TargetFile) In _OutFileList
      _file.Value.DeleteTemp()
    Next
  End Sub

  ''' <summary>
  ''' Rename all files that are a temp file to their target name
  ''' </summary>
  Public Sub RenameAllFiles()
    For Each _file As KeyValuePair(Of String, TargetFile) In _OutFileList
      _file.Value.RenameToFinal()
    Next
  End Sub

  Friend Sub New()
    OverwriteExistingTargets = False
    _OutFileList = New Dictionary(Of String, TargetFile)
  End Sub
End Class
