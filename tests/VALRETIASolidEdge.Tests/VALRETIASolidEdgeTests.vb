''' <summary>
''' 005 on the SE stand-in: the rules the example rests on - standard properties written by their
''' German names are the ones read by ID, the name-based get tells "not found" from "failed", and
''' frame detection (too-short sides give no frame; a frame without title elements gives the
''' lower-right corner as its title area).
''' </summary>
Public Class VALRETIASolidEdgeTests
    Private Shared ReadOnly DataDir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")
    Private ReadOnly _App As New SEStandIn.Application()

    <Fact>
    Public Sub PropertySetByGermanNameIsReadByID()
        Dim doc As Object = _App.Open(Path.Combine(DataDir, "plate.par"))
        For Each c In {Tuple.Create("Kategorie", P.sePropsCategory, "Category"), Tuple.Create("Firma", P.sePropsCompany, "Company"),
                       Tuple.Create("Dokumentnummer", P.sePropsDocumentNumber, "Document Number"), Tuple.Create("Stichwörter", P.sePropsKeywords, "Keywords"),
                       Tuple.Create("Material", P.sePropsMaterial, "Material")}
            Assert.True(SEProperties.SetDocPropertyByName(doc, c.Item1, "v-" & c.Item1))
            Dim stored As String = ""
            Assert.Equal("v-" & c.Item1, SEProperties.GetDocPropertyByID(doc, c.Item2, stored))
            Assert.Equal(c.Item3, stored)
        Next
    End Sub

    <Fact>
    Public Sub PropertyByNameMissingGivesNothingFailedGivesEmpty()
        Dim doc As Object = _App.Open(Path.Combine(DataDir, "plate.par"))
        Assert.Null(SEProperties.GetDocPropertyByName(doc, "Custom", "Titel"))
        Assert.Equal("", SEProperties.GetDocPropertyByName(doc, "NoSuchSet", "Title"))
    End Sub

    <Fact>
    Public Sub LinesShorterThanTheThresholdGiveNoFrame()
        Dim draft As SolidEdgeDraft_VALRETIA.DraftDocument = _App.Open(Path.Combine(DataDir, "boundary.dft"))
        Dim frame As SE_2dArea = Nothing
        Assert.False(DraftBoundary.GetFrame(draft.Sheets.Item("Short"), frame))
        Assert.Null(frame)
    End Sub

    <Fact>
    Public Sub FrameWithoutTitleElementsGivesTheLowerRightCorner()
        Dim draft As SolidEdgeDraft_VALRETIA.DraftDocument = _App.Open(Path.Combine(DataDir, "boundary.dft"))
        Dim sheet As SolidEdgeDraft_VALRETIA.Sheet = draft.Sheets.Item("Bare")
        Dim frame As SE_2dArea = Nothing, title As SE_2dArea = Nothing
        Assert.True(DraftBoundary.GetFrame(sheet, frame))
        Assert.True(DraftBoundary.GetTitleArea(sheet, frame, 0.001, 0.0005, title))
        Assert.Equal({0.287, 0.01, 0.287, 0.01}, {title.XMin, title.YMin, title.XMax, title.YMax})
    End Sub
End Class
