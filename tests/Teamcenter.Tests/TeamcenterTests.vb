' Tests of the Teamcenter library (010): the metadata beside a document (IxfInfo) in the form the
' Solid Edge version selects, and the item type dictionary beside the PDM cache. One class: the
' version is shared by the module.
Public Class TeamcenterTests
    ''' <summary>
    ''' Data folder beside the test assembly; both IxfInfo tests read the same part.par, so the
    ''' values they see differ only by the SEVersion set before construction.
    ''' </summary>
    Private Shared ReadOnly Data As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")

    <Fact>
    Public Sub IxfInfo_FromVersion106_ReadsTheXmlForm()
        ' SEVersion is shared state. Each IxfInfo test sets it before constructing IxfInfo,
        ' because the form read depends on it.
        SE_Teamcenter.SEVersion = 106
        Dim info As New SE_Teamcenter.IxfInfo(Path.Combine(Data, "ixf", "part.par"))
        Assert.Equal({"4711", "Shaft", "Drive shaft", "SE_Part", "Design part"}, {info.ItemID, info.ItemName, info.ItemDescription, info.ItemType, info.ItemTypeDisplayName})
        Assert.Equal({"C", "Longer", "SE_PartRevision", "4711/C;1-Shaft"}, {info.RevisionID, info.RevisionDescription, info.RevisionType, info.RevisionObjString})
        ' The file may list several statuses, but only the first one is returned.
        Assert.Equal("Released", info.RevisionStatus) ' the first release status only
        Assert.Equal({"4711/C-Shaft", "Model"}, {info.DSName, info.DSDescription})
        ' 86400 seconds is exactly one day.
        Assert.Equal(86400, info.FileTCDateSeconds)
        Assert.True(info.CheckedOut)
        Assert.False(info.CheckedOutOther)
        Assert.Equal("jdoe", info.CheckedOutByUser)
    End Sub

    <Fact>
    Public Sub IxfInfo_BeforeVersion106_ReadsTheIxfFormWithoutItsNewerFields()
        ' Version 105 selects the older form. Fields that form lacks keep their defaults: an empty
        ' string or 0.
        SE_Teamcenter.SEVersion = 105
        Dim info As New SE_Teamcenter.IxfInfo(Path.Combine(Data, "ixf", "part.par"))
        Assert.Equal("B", info.RevisionID)
        Assert.Equal("", info.ItemTypeDisplayName)
        Assert.Equal("", info.RevisionStatus)
        Assert.Equal(0, info.FileTCDateSeconds)
        Assert.False(info.CheckedOut)
        Assert.True(info.CheckedOutOther)
        Assert.Equal("asmith", info.CheckedOutByUser)
    End Sub

    <Fact>
    Public Sub GetTCTypeDictionary_MapsTheFirstListOfEachFamily_FirstEntryWins()
        ' The pdm cache holds the admin file. Only the first list of each family is read, so the
        ' result has two types, and a type listed twice keeps its first display name.
        Dim pdm As New SEStandIn.TeamcenterTCE With {.Active = True, .CachePath = Path.Combine(Data, "pdm", "cache")}
        Dim types = SE_Teamcenter.GetTCTypeDictionary(pdm)
        Assert.Equal(2, types.Count)
        Assert.Equal("Design part", types("SE_Part"))
        Assert.Equal("Assembly", types("SE_Assembly"))
    End Sub

    <Fact>
    Public Sub GetTCTypeDictionary_WithoutAdminFile_ReturnsNothing()
        ' This cache folder has no admin file, so the result is Nothing rather than an empty
        ' dictionary.
        Dim pdm As New SEStandIn.TeamcenterTCE With {.Active = True, .CachePath = Path.Combine(Data, "ixf", "cache")}
        Assert.Null(SE_Teamcenter.GetTCTypeDictionary(pdm))
    End Sub
End Class
