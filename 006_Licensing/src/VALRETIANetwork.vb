Imports System.IO

Friend Class VALRETIANetwork

    Public Declare Ansi Function WNetGetConnection Lib "mpr.dll" Alias "WNetGetConnectionA" _
        (ByVal lpszLocalName As String, _
         ByVal lpszRemoteName As String, _
         ByRef cbRemoteName As Integer) As Integer

    ''' <summary>
    ''' A path starting with \\ returns before DriveInfo is built, since DriveInfo rejects UNC
    ''' paths. A null path throws.
    ''' </summary>
    Public Shared Function IsNetworkPath(ByVal pathIn As String) As Boolean

        'this function returns true if the supplied path begins with UNC path string \\
        'or if the underlying drive letter is mapped to a network drive
        '
        'otherwise returns false

        'quick test for UNC path
        If pathIn.StartsWith("\\") Then Return True

        'more involved check for mapped path
        Dim driveLetter As New DriveInfo(pathIn)
        Return (driveLetter.DriveType = DriveType.Network)

    End Function

    ''' <summary>
    ''' Local and UNC paths come back unchanged; if the lookup for a mapped drive fails, the path is
    ''' rebuilt on its drive letter.
    ''' </summary>
    Public Shared Function GetUNCPath(ByVal pathIn As String) As String

        'get directory info object
        Dim d As New DirectoryInfo(pathIn)

        'extract the root (drive letter)
        Dim root As String = d.Root.FullName.TrimEnd("\"c)

        If Not (root.StartsWith("\\")) Then
            'create a drive object
            Dim dr As New DriveInfo(pathIn)

            If dr.DriveType = DriveType.Network Then
                'create the temp storage for the resolved UNC path
                Dim tempPath As String = Space(160)

                'get drive name of drive object (drive letter with ":")
                Dim driveLetter As String = dr.Name.Substring(0, 2)

                'use WINAPI call to retrieve the UNC path associated with drive letter
                ' mpr.dll exists only on Windows; where it is missing the lookup counts as failed.
                Try
                If WNetGetConnection(driveLetter, _
                                 tempPath, _
                                 tempPath.Length) = 0 Then

                    'get connection success, so assign the UNC path to root
                    root = tempPath.Trim
                    ' Drops the last character left after trimming the 160-character buffer the
                    ' call wrote into.
                    root = root.Remove(root.Length - 1, 1)
                Else
                    'lookup failed, so keep the drive root with its separator
                    root = d.Root.FullName
                End If
                Catch ex As Exception
                End Try

                'recombine root with rest of path and return
                Return Recombine(root, d)
            Else
                'not a network drive, so just return the original path
                Return pathIn
            End If

        Else
            'got UNC path so return it unaltered
            Return pathIn
        End If

    End Function

    Private Shared Function Recombine(ByVal root As String, _
                               ByVal d As DirectoryInfo) As String

        Dim S As New Stack

        ' Names are pushed leaf first so popping yields them root first: Z:\a\b pushes b then a,
        ' giving \\srv\share\a\b.
        While Not d.Parent Is Nothing
            S.Push(d.Name)
            d = d.Parent
        End While

        While S.Count > 0
            ' A segment that Path.Combine rejects is skipped, and root keeps what was built so
            ' far.
            Try
                root = Path.Combine(root, CStr(S.Pop))
            Catch ex As Exception
                'preserve return value
            End Try
        End While

        Return root

    End Function

End Class
