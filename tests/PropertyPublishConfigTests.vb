''' <summary>
''' Tests that a saved PropertyPublishConfig is read back for its plan, that GetSTKNR takes the
''' first listed attribute holding a value, and that GetVerteilerabgang fills the outlet template.
''' </summary>
Public Class PropertyPublishConfigTests
    <Fact>
    Public Sub SavedConfigIsReadBackFromBesideThePlan()
        Dim doc = NewDoc(ownDir:=True)
        ' The plan has a folder of its own, so no config is found for it before saving.
        Assert.Null(PropertyPublishConfig.GetConfig(doc))

        Dim config As New PropertyPublishConfig With {.ConfigType = "LAYER", .SymbSTKNRAtts = {"STKNR", "STKR"}, .VerteilerBlockNames = {"UV_*"},
                                                      .NumElementsHighlightColorSorted = "#FFFF00FF"}
        config.NetzLayer.Add(New NetzLayerConfig With {.Netz = "AV", .Layers = {"E_AV*"}, .RaumBlockVertNrAtt = "AVVB"})
        PropertyPublishConfig.SaveConfig(doc, config)

        Dim read = PropertyPublishConfig.GetConfig(doc)
        Assert.Equal("LAYER", read.ConfigType)
        Assert.Equal({"STKNR", "STKR"}, read.SymbSTKNRAtts)
        ' SymbSTKNRAtt is expected to be the first of SymbSTKNRAtts.
        Assert.Equal("STKNR", read.SymbSTKNRAtt)
        Assert.Equal("AVVB", read.NetzLayer.Single().RaumBlockVertNrAtt)
        Assert.Equal({"E_AV*"}, read.NetzLayer.Single().Layers)
        Assert.Equal("#FFFF00FF", read.NumElementsHighlightColorSorted)
    End Sub

    <Fact>
    Public Sub GetSTKNRTakesTheFirstAttributeThatHoldsANumber()
        Dim doc = NewDoc()
        Dim config As New PropertyPublishConfig With {.SymbSTKNRAtts = {"STKNR", "STKR"}}
        Dim lamp = Add(Of ISHGIcon)(doc, 223, "L1", "E", 0, 0, "STKNR", "", "STKR", "UV1/1/A/x/01")
        ' STKNR is empty, so STKR, the next attribute, supplies the number.
        Assert.Equal("UV1/1/A/x/01", config.GetSTKNR(ThemeFields(lamp)))
        ThemeFields(lamp)("stknr") = "UV2/1/A/x/02"
        ' Once STKNR holds a value it wins because it comes first; the value is written through
        ' the lower-case key.
        Assert.Equal("UV2/1/A/x/02", config.GetSTKNR(ThemeFields(lamp)))
        Assert.Null(config.GetSTKNR(ThemeFields(Add(Of ISHGIcon)(doc, 223, "L2", "E", 0, 0))))
    End Sub

    <Fact>
    Public Sub VerteilerabgangCutsTheCircuitAfterTheDigitsBehindTheSeparator()
        Dim config As New PropertyPublishConfig With {.VerteilerabgangTemplate = "{0}-{1}", .VerteilerabgangSeparator = "."}
        ' "3.12a" is cut after the digits behind "." to give "3.12"; "L7" has no separator and is
        ' kept whole.
        Assert.Equal("UV1-3.12", config.GetVerteilerabgang("3.12a", "UV1"))
        Assert.Equal("UV1-L7", config.GetVerteilerabgang("L7", "UV1"))
    End Sub
End Class
