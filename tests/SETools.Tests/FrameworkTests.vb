''' <summary>
''' These tests check three framework parts: the NLS lookup of translated strings, the
''' ProgramOptions profile that saves and reloads an options object's properties, and the Logging
''' writer. NLS is built from an application name, a language and a folder. Its lookups take a
''' section-qualified key, set a return code and fill the given values into the text in order. In
''' the options tests, a SampleOptions object is registered with AddPrivateOption before
''' InitializePrivate, changed, saved with SaveUserChanges, then read back into a fresh object by a
''' second ProgramOptions on the same folder.
''' </summary>
Public Class NLSTests
    Private Shared ReadOnly LangPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Languages")

    <Fact>
    Public Sub ReadsKeysAndSubstitutes()
        Dim nls As New NLS("TestApp", "en-US", LangPath)
        ' The return code starts at -1, so the 0 after the lookup shows that GetNLString set it.
        Dim rc As Integer = -1
        Assert.Equal("Drawing tools", nls.GetNLString("Main.Title", rc))
        Assert.Equal(0, rc)
        ' The key is given in lower case and is still found. Anna and 3 fill the text's inserts in
        ' the order given.
        Assert.Equal("Hello Anna, you have 3 files", nls.GetNLString("main.greeting", rc, "Anna", "3"))
        ' The expected a=b;c holds = and ;, the characters that split keys and mark comments in a
        ' language file, so the value must be read past them.
        Assert.Equal("a=b;c", nls.GetNLString("Main.Quoted", rc))
        Assert.Equal(42, nls.GetNLInt("Main.Count", rc))
    End Sub

    <Fact>
    Public Sub MissingKeyGivesRC1AndMarkedKey()
        Dim nls As New NLS("TestApp", "en-US", LangPath)
        Dim rc As Integer = 0
        ' A missing key comes back wrapped in question marks, and the return code is set to
        ' NLERR_NO_STRING.
        Assert.Equal("?Main.Nothing?", nls.GetNLString("Main.Nothing", rc))
        Assert.Equal(NLS.NLERR_NO_STRING, rc)
    End Sub

    <Fact>
    Public Sub FallsBackToAFileOfTheSameLanguage()
        Dim nls As New NLS("TestApp", "en-GB", LangPath)
        ' Asked for en-GB, the object reports en-US as its Language, so Language names the file
        ' actually loaded.
        Assert.Equal("en-US", nls.Language)
        Assert.Equal("Drawing tools", nls.GetNLString("Main.Title", 0))
    End Sub
End Class

''' <summary>
''' SampleOptions has one property each of string, integer, double, boolean and list type. Category
''' names the section each property is saved under.
''' </summary>
Public Class SampleOptions
    <Category("General"), DisplayName("Name")>
    Public Property Name As String = "none"
    <Category("General"), DisplayName("Count")>
    Public Property Count As Integer = 1
    <Category("General"), DisplayName("Factor")>
    Public Property Factor As Double = 0.5
    <Category("General"), DisplayName("Enabled")>
    Public Property Enabled As Boolean = False
    <Category("Lists"), DisplayName("Items")>
    Public Property Items As New List(Of String)
End Class

Public Class ProgramOptionsTests
    <Fact>
    Public Sub WritesAnXmlProfileAndReadsItBack()
        ' A folder named by a new GUID keeps test runs from reading each other's profiles.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "setools-opt-" & Guid.NewGuid().ToString("N"))
        Dim written As New ProgramOptions("SampleTool") With {.PrivatePath = dir, .PrivateOptType = ProgramOptions.OptTypePrivate.OptTypeXML}
        Dim opt As New SampleOptions()
        ' The instance registered here is the one changed below, and SaveUserChanges writes its
        ' current values.
        written.AddPrivateOption(opt)
        Assert.True(written.InitializePrivate())
        opt.Name = "Bracket" : opt.Count = 7 : opt.Factor = 2.25 : opt.Enabled = True
        opt.Items.AddRange({"a", "b"})
        written.SaveUserChanges()
        ' Each Category becomes a section element in the XML profile.
        Assert.Contains("<section name=""General"">", File.ReadAllText(written.PrivateFileName))

        ' A second ProgramOptions reads the saved file into a new object, so the asserts see only
        ' what reached the file.
        Dim reread As New ProgramOptions("SampleTool") With {.PrivatePath = dir, .PrivateOptType = ProgramOptions.OptTypePrivate.OptTypeXML}
        Dim back As New SampleOptions()
        reread.AddPrivateOption(back)
        Assert.True(reread.InitializePrivate())
        Assert.Equal("Bracket", back.Name)
        Assert.Equal(7, back.Count)
        Assert.Equal(2.25, back.Factor)
        Assert.True(back.Enabled)
        Assert.Equal({"a", "b"}, back.Items)
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub ADoubleSavedInExponentFormReadsBack()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "setools-opt-" & Guid.NewGuid().ToString("N"))
        Dim written As New ProgramOptions("SampleTool") With {.PrivatePath = dir, .PrivateOptType = ProgramOptions.OptTypePrivate.OptTypeXML}
        Dim opt As New SampleOptions()
        written.AddPrivateOption(opt)
        Assert.True(written.InitializePrivate())
        ' By default .NET writes 0.00001 as 1E-05, so the reader must accept exponent notation.
        opt.Factor = 0.00001
        written.SaveUserChanges()

        Dim reread As New ProgramOptions("SampleTool") With {.PrivatePath = dir, .PrivateOptType = ProgramOptions.OptTypePrivate.OptTypeXML}
        Dim back As New SampleOptions()
        reread.AddPrivateOption(back)
        Assert.True(reread.InitializePrivate())
        Assert.Equal(0.00001, back.Factor)
        Directory.Delete(dir, True)
    End Sub

    <Theory>
    <InlineData(ProgramOptions.OptTypePrivate.OptTypeXML)>
    <InlineData(ProgramOptions.OptTypePrivate.OptTypeIni)>
    Public Sub AListSavedShorterReadsBackShorter(type As ProgramOptions.OptTypePrivate)
        Dim dir As String = Path.Combine(Path.GetTempPath(), "setools-opt-" & Guid.NewGuid().ToString("N"))
        Dim written As New ProgramOptions("SampleTool") With {.PrivatePath = dir, .PrivateOptType = type}
        Dim opt As New SampleOptions()
        written.AddPrivateOption(opt)
        Assert.True(written.InitializePrivate())
        opt.Items.AddRange({"a", "b", "c"})
        written.SaveUserChanges()
        ' RemoveRange(1, 2) leaves only a. Saving over a profile that held three entries must drop
        ' the other two, in both XML and INI.
        opt.Items.RemoveRange(1, 2)
        written.SaveUserChanges()

        Dim reread As New ProgramOptions("SampleTool") With {.PrivatePath = dir, .PrivateOptType = type}
        Dim back As New SampleOptions()
        reread.AddPrivateOption(back)
        Assert.True(reread.InitializePrivate())
        Assert.Equal({"a"}, back.Items)
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub LoggingAtTheDefaultMaximumLevelWritesNothing()
        Dim file As String = Path.Combine(Path.GetTempPath(), "setools-log-" & Guid.NewGuid().ToString("N") & ".log")
        Dim log As New VALRETIA.Framework.IO.Logging(VALRETIA.Framework.IO.Logging.LogMethod.LogToTextfile) With {.LoggingFilename = file}
        ' No level is set on the logger, so at the default maximum this level-0 message must not
        ' create the file.
        log.WriteLog("Main", 0, "logging is off")
        Assert.False(IO.File.Exists(file))
    End Sub
End Class
