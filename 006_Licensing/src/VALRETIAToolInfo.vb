Imports System.IO

''' <summary>
''' Datenkapselungsklasse für ToolInformationen
''' </summary>
Public Class ToolCommandInfoHelper
    ''' <summary>
    ''' Die ID des Befehlsobjekts
    ''' </summary>
    Public Property ID As Integer
    ''' <summary>
    ''' Der Befehl als Name/Nummer
    ''' </summary>
    Public Property Command As String
    ''' <summary>
    ''' Der Meldungstext mit Lizenzabfrage
    ''' </summary>
    Public Property Message As String
    ''' <summary>
    ''' Die Beschreibung ohne Lizenzinformationen
    ''' </summary>
    Public Property Description As String
    ''' <summary>
    ''' Die Gruppenzuordnung als string
    ''' </summary>
    Public Property Group As String
    ''' <summary>
    ''' Das Befehlsicon
    ''' </summary>
    Public Property Icon As String
    Public Property Style As Integer
End Class

Friend Class InternetHelper
    Private Const VALRETIA_URL_PBUTOOLS As String = "https://updates.example/tools/SETOOLS{0}.txt"

    ''' <summary>Prüfung, ob URL existiert</summary>
    ''' <param name="HelpURL">Die zu überprüfende HilfeUrl</param>
    ''' <returns>True, wenn die Datei existiert</returns>
    ''' <remarks>Läd die Datei in das temporäre Verzeichnis herunter und prüft, ob sie angekommen ist</remarks>
    Friend Shared Function URLExists(ByVal HelpURL As String) As Boolean
        If My.Computer.Network.IsAvailable Then
            'Zielpfad festlegen (Temporäres Verzeichnis)
            Dim TargetTemp As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\testhelp.tmp"
            'Lokale kopie löschen, falls vorhanden
            Try
                If My.Computer.FileSystem.FileExists(TargetTemp) Then
                    File.Delete(TargetTemp)
                End If
            Catch ex As Exception
                ' A leftover copy that cannot be deleted would look like a successful download, so
                ' the check gives False instead.
                TargetTemp = ""
            End Try
            If TargetTemp <> "" Then
                Try
                    'Datei herunterladen
                    My.Computer.Network.DownloadFile(HelpURL, TargetTemp)
                Catch ex As Exception
                    'Fehler ignorieren
                End Try
                ' Download errors are swallowed, so the file being there is the only sign of
                ' success.
                If File.Exists(TargetTemp) Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If
        Return False
    End Function
    Private Shared Function GetVersionFile(ByVal Major As Integer) As String
        If My.Computer.Network.IsAvailable AndAlso Major > 0 Then
            ' The major version picks the file, e.g. 3 gives SETOOLS3.txt. A major of 0 or less
            ' never downloads.
            Dim UpdateFile As String = String.Format(VALRETIA_URL_PBUTOOLS, Major)

            'Zielpfad festlegen (Temporäres Verzeichnis)
            Dim Target As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\valretiaVers.txt"
            'Lokale kopie löschen, falls vorhanden
            Try
                If My.Computer.FileSystem.FileExists(Target) Then
                    File.Delete(Target)
                End If
            Catch ex As Exception
                'Fehler ignorieren
            End Try

            Try
                'Datei herunterladen
                My.Computer.Network.DownloadFile(UpdateFile, Target)
            Catch ex As Exception
                Return ""
            End Try
            If (My.Computer.FileSystem.FileExists(Target)) Then
                Return Target
            End If
        End If
        Return ""
    End Function

    Friend Shared Function NewVersionAvailable(ByVal ThisVersion As Version, ByVal ThisSEVersion As Version, ByRef VersionString As String, ByRef SENewMP As String) As Boolean
        Dim VersionFile As String = GetVersionFile(ThisVersion.Major)
        Dim strLines() As String
        Dim VersionValues() As String = Nothing
        Dim NewVersion As Version, NewSEVersion As Version
        Dim UpdateValid As Boolean = False
        VersionString = ""
        SENewMP = ""
        If Not String.IsNullOrEmpty(VersionFile) Then
            ' Read errors here are not caught and reach the caller.
            strLines = File.ReadAllLines(VersionFile)
            For Each strLine As String In strLines
                'Kommentar?
                If strLine.StartsWith(";") Then
                    Continue For
                End If
                VersionValues = strLine.Split(CChar(":"))
                If VersionValues IsNot Nothing AndAlso VersionValues.Count > 1 Then
                    If VersionValues(0).ToLower().StartsWith("version") Then
                        NewVersion = GetNewerVersion(ThisVersion, VersionValues(1))
                        ' Later matching lines overwrite earlier ones, so the last valid entry
                        ' wins.
                        If NewVersion.Major > 0 Then
                            VersionString = NewVersion.ToString
                            UpdateValid = True
                        End If
                    ElseIf VersionValues(0).ToLower().StartsWith("solidedge") Then
                        NewSEVersion = GetNewerVersion(ThisSEVersion, VersionValues(1))
                        ' Build holds the maintenance pack, e.g. "219.0.5" gives MP5. A two-part
                        ' value has Build -1 and is skipped.
                        If NewSEVersion.Major > 0 And NewSEVersion.Build > 0 Then
                            SENewMP = "MP" & NewSEVersion.Build.ToString()
                            UpdateValid = True
                        End If
                    End If
                End If
            Next
            File.Delete(VersionFile)
        Else
            ' "?" means the file could not be fetched, while "" means no newer version was found.
            VersionString = "?"
        End If

        Return UpdateValid
    End Function

    Private Shared Function GetNewerVersion(ByVal CurrentVersion As Version, ByVal NewVersion As String) As Version
        Dim oNewVersion As Version = Nothing
        Version.TryParse(NewVersion, oNewVersion)
        ' Only a strictly newer version counts, so a file listing exactly the installed version
        ' reports no update.
        If oNewVersion IsNot Nothing AndAlso CurrentVersion.CompareTo(oNewVersion) < 0 Then
            Return oNewVersion
        Else
            ' An empty Version is 0.0, so callers treat Major = 0 as "not parseable or not newer".
            Return New Version
        End If
    End Function

End Class
