''' <summary>
''' Information for a document (part, drawing, ...)
''' </summary>
Friend Class BaseFileInfo
    Implements IFileInfo
    Implements IComparable

    ''' <summary>
    ''' File name without its extension, derived by FillFileStrings; it stays Nothing for an
    ''' instance built with the parameterless constructor.
    ''' </summary>
    Private _Name As String
    Private _FullFileName As String

    Private _FileName As String
    Private _Extension As String
    ''' <summary>
    ''' Snapshot of whether the file existed, taken at construction or at the last Refresh; it is
    ''' not re-checked when FileExists is read.
    ''' </summary>
    Private _FileExists As String

    Public ReadOnly Property Name() As String Implements IFileInfo.Name
        Get
            Return _Name
        End Get
    End Property

    Public ReadOnly Property FullFileName() As String Implements IFileInfo.FullFileName
        Get
            Return _FullFileName
        End Get
    End Property

    Public ReadOnly Property FileName() As String Implements IFileInfo.FileName
        Get
            Return _FileName
        End Get
    End Property

    Public ReadOnly Property Extension() As String Implements IFileInfo.Extension
        Get
            Return _Extension
        End Get
    End Property

    Public ReadOnly Property FileExists() As Boolean Implements IFileInfo.FileExists
        Get
            Return _FileExists
        End Get
    End Property

    ''' <summary>
    ''' The full path's string hash as text, so paths that differ only in letter case give different
    ''' keys, and equal keys do not prove equal paths.
    ''' </summary>
    Public ReadOnly Property Key() As String Implements IFileInfo.Key
        Get
            Key = FullFileName.GetHashCode.ToString
        End Get
    End Property

    Private _DatasetName As String = ""
    Public Property DatasetName() As String Implements IFileInfo.DatasetName
        Get
            Return _DatasetName
        End Get
        Set(ByVal value As String)
            _DatasetName = value
        End Set
    End Property

    Private _Status As String = ""
    Public Property Status() As String Implements IFileInfo.Status
        Get
            Return _Status
        End Get
        Set(ByVal value As String)
            _Status = value
        End Set
    End Property

    Private _IsCheckedOut As Boolean = False
    Public Property IsCheckedOut() As Boolean Implements IFileInfo.IsCheckedOut
        Get
            Return _IsCheckedOut
        End Get
        Set(ByVal value As Boolean)
            _IsCheckedOut = value
        End Set
    End Property

    Private _IsCheckedOutOther As Boolean = False
    Public Property IsCheckedOutOther() As Boolean Implements IFileInfo.IsCheckedOutOther
        Get
            Return _IsCheckedOutOther
        End Get
        Set(ByVal value As Boolean)
            _IsCheckedOutOther = value
        End Set
    End Property

    Private _CheckedOutByUser As String = ""
    Public Property CheckedOutByUser() As String Implements IFileInfo.CheckedOutByUser
        Get
            Return _CheckedOutByUser
        End Get
        Set(ByVal value As String)
            _CheckedOutByUser = value
        End Set
    End Property


    ''' <summary>
    ''' Empty placeholder: no name is derived, and the save date and TC time keep their defaults, so
    ''' CompareTo has nothing meaningful to order it by.
    ''' </summary>
    Public Sub New()
        _FullFileName = ""
        _FileName = ""
        _Extension = ""
        _FileExists = False
    End Sub

    ''' <summary>
    ''' FillFileStrings needs _FullFileName set first; the write time is read only for an existing
    ''' file, otherwise _LastSaveDate keeps Date's default value.
    ''' </summary>
    Public Sub New(ByVal FullFileName As String)
        _FullFileName = FullFileName
        _FileExists = IO.File.Exists(FullFileName)

        FillFileStrings()
        If _FileExists Then
            _LastSaveDate = (IO.File.GetLastWriteTime(FullFileName))
        End If
    End Sub
    Private _LastSaveDate As Date
    ''' <summary>
    ''' Time supplied by the caller; zero or negative makes CompareTo fall back to last write times.
    ''' </summary>
    Private _TCTimeSeconds As Integer

    Public Sub New(ByVal FullFileName As String, ByVal TCTime As Integer)
        Me.New(FullFileName)
        _TCTimeSeconds = TCTime
    End Sub

    Public Sub New(ByVal FilePath As String, ByVal Filename As String, ByVal TCTime As Integer)
        Me.New(IO.Path.Combine(FilePath, Filename), TCTime)
    End Sub

    ''' <summary>
    ''' When the file has disappeared, _LastSaveDate keeps its earlier value, while the TC time is
    ''' always replaced.
    ''' </summary>
    Public Sub Refresh(ByVal TCTime As Integer)
        _FileExists = IO.File.Exists(FullFileName)
        If _FileExists Then
            _LastSaveDate = (IO.File.GetLastWriteTime(FullFileName))
        End If
        _TCTimeSeconds = TCTime
    End Sub

    ''' <summary>
    ''' The argument is converted to BaseFileInfo. When both files exist, the TC times are compared
    ''' if both are positive, otherwise the write times; if either file is missing the result is 0.
    ''' Example: model TC time 500 against draft 300 gives a positive result, which DisplayModelInfo
    ''' reads as an out-of-date draft.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim b As BaseFileInfo = obj

        If Me.FileExists And b.FileExists Then
            If b._TCTimeSeconds > 0 And _TCTimeSeconds > 0 Then
                Return _TCTimeSeconds.CompareTo(b._TCTimeSeconds)
            Else
                Return _LastSaveDate.CompareTo(b._LastSaveDate)
            End If
        Else
            Return 0
        End If
    End Function

    Public Overrides Function ToString() As String
        Return String.Format("FInfo: {0}", FileName)

    End Function
    ''' <summary>
    ''' Example: "C:\a\part1.par" gives FileName "part1.par", Extension ".par" and Name "part1";
    ''' with no extension, Name is the whole file name.
    ''' </summary>
    Private Sub FillFileStrings()
        _FileName = IO.Path.GetFileName(FullFileName)
        _Extension = IO.Path.GetExtension(FullFileName)
        _Name = FileName.Substring(0, FileName.Length - Extension.Length)

    End Sub

End Class
