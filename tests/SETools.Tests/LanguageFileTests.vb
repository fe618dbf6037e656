''' <summary>
''' For each of six tools, this test loads the English and German language files through NLS from
''' the tool's Languages folder, found under the folder that holds SETools.sln. The two files must
''' give the same translation count. Every section.key parsed from the English file must also be
''' found in the German one.
''' </summary>
Public Class LanguageFileTests
    ''' <summary>Each tool's de-DE language file, read through the framework's NLS, holds every key of its en-US file and no others.</summary>
    <Fact>
    Public Sub EveryToolsGermanFileHasTheKeysOfItsEnglishFile()
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up one folder at a time from the run folder until it reaches the folder that holds
        ' SETools.sln.
        While Not File.Exists(Path.Combine(root, "SETools.sln"))
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
        End While
        For Each tool As String() In {({"002_DrawingFinder", "DftMgr"}), ({"003_DorvoMex", "RndTan"}), ({"004_RalvoVan", "DimEd"}),
                                      ({"007_VALRETIASEToolExpERP", "ExpERP"}), ({"008_GarvoTia", "GenTol"}), ({"013_GardaZo", "Weld2D"})}
            Dim dir As String = Path.Combine(root, tool(0), "Languages")
            Dim english As New NLS(tool(1), "en-US", dir)
            Dim german As New NLS(tool(1), "de-DE", dir)
            ' The German object must keep de-DE, so a fallback to another language's file would
            ' fail here.
            Assert.Equal("de-DE", german.Language)
            Assert.Equal(english.TranslationsCount, german.TranslationsCount)
            Dim section As String = ""
            For Each line As String In File.ReadAllLines(Path.Combine(dir, tool(1) & "_lan_en-US.txt")).Select(Function(l) l.Trim())
                If line = "" OrElse line.StartsWith(";") OrElse line.StartsWith("'") Then Continue For
                If line.StartsWith("[") Then
                    ' A header such as [Main] sets the section Main. A line such as Title=...
                    ' under it becomes the key Main.Title, the form that GetNLString looks up.
                    section = line.Substring(1, line.IndexOf("]") - 1)
                Else
                    Dim key As String = section & "." & line.Substring(0, line.IndexOf("="))
                    Dim rc As Integer = -1
                    german.GetNLString(key, rc)
                    ' A text with \(n) but no values gives NLERR_NO_INSERT_VALUE; only a missing key matters here.
                    Assert.True(rc <> NLS.NLERR_NO_STRING, tool(1) & "_lan_de-DE.txt lacks " & key)
                End If
            Next
        Next
    End Sub
End Class
