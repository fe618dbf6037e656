''' <summary>
''' The License manager's tool loading over the run folder's Tools (out/Tools, where the build puts
''' the tools) and the licence rules it rests on. No licence key exists here, so every licence a
''' test can give is one that does not decrypt.
''' </summary>
Public Class LicensingTests
    Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
    Private Shared ReadOnly LicFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "madehere.lic")

    ''' <summary>The licences of a .lic file made here, read as the License manager reads them.</summary>
    Private Shared Function FileLicenses(ByRef evaluated As Integer) As Licensing.VALRETIATools_Licenses
        Dim lines = File.ReadAllLines(LicFile).Where(Function(l) l <> "" AndAlso Not l.StartsWith(";")).ToArray()
        Dim lics As New Licensing.VALRETIATools_Licenses()
        evaluated = lics.EvaluateLicenseString(Licensing.MOD_Crypt.DecryptText(lines(0)) & String.Concat(lines.Skip(1).Select(Function(l) "#" & l)), 219)
        Return lics
    End Function

    Private Shared Function LoadTools() As Licensing.SEAddinTools
        Dim tools As New Licensing.SEAddinTools()
        tools.ToolPath = Path.Combine(Root, "out", "Tools")
        tools.LoadPBUSETools(Nothing, Nothing, Nothing, False, Nothing)
        Return tools
    End Function

    <Fact>
    Public Sub ToolsFolderListsTheBuiltTool()
        Dim tools = LoadTools()
        Assert.True(tools.ContainsKey(2), "GarvoTia.dll (GenTol, index 2) not found in " & tools.ToolPath & ": " & tools.ToolErrors)
        Dim genTol = tools.Item(2)
        Assert.Equal("GenTol", genTol.ToolShortName)
        Assert.Equal(2, genTol.ToolIndex)
        Assert.NotEqual("", genTol.ToolName)
        Assert.Equal(Licensing.SEAddinToolInfo.LicenseStatusEnum.LicenseNotFound, genTol.LicenseStatus)
    End Sub

    <Fact>
    Public Sub LicenceFileWhoseHeaderDoesNotDecryptIsRefused()
        Dim evaluated As Integer
        Dim lics = FileLicenses(evaluated)
        Assert.Equal(0, evaluated)
        Assert.False(lics.ValidLicenses)
        Assert.Equal(Licensing.SEAddinToolInfo.LicenseStatusEnum.LicenseNotFound,
                     lics.TestLicense1(1, 219, "{8F2A6A4B-1C3D-4E5F-9A0B-1C2D3E4F5A6B}", Now))
    End Sub

    <Fact>
    Public Sub UnlicensedToolStaysDisabled()
        Dim tools = LoadTools()
        Dim evaluated As Integer
        tools.SetAllToolLicenses(FileLicenses(evaluated))
        Dim genTol = tools.Item(2)
        genTol.SetEnabled(True)
        Assert.True(genTol.NeedsLicense)
        Assert.False(genTol.IsLicensed)
        Assert.False(genTol.Enabled)
    End Sub

    ''' <summary>Export ERP's global preference classes read from the shipped Preferences/ExpERP.xml (no version entry).</summary>
    <Fact>
    Public Sub ExpERPPreferencesOpenWithoutVersionMismatch()
        Dim prefs As New Licensing.Preferences With {.Tools = LoadTools(), .ToolKey = 12, .MsgNLS = New VALRETIA.Framework.Text.NLS(), .EditMode = False}
        Assert.Empty(Answering(Windows.Forms.DialogResult.OK, Sub() prefs.InitForm()))
        Assert.True(prefs.IsInitialized)
    End Sub
End Class
