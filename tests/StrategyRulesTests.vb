''' <summary>
''' Tests the rules by which each publishing strategy fills element records. Each test builds a plan
''' in memory, publishes it through KMToolsDataProvider, and reads the last record under an element
''' key. The default rules apply when no config stands beside the plan; the layer rules read a
''' config saved in the plan's own folder and find boards through the layers of each net.
''' </summary>
Public Class DefaultStrategyRulesTests
    Private Shared Function Lamp(doc As XMLDoc, name As String, p As String, stkr As String) As ISHGIcon
        ' At (1,1) the lamp lies in R1 and names R1 as its room.
        Return Add(Of ISHGIcon)(doc, 223, name, "E", 1, 1, "P", p, "STKR", stkr, "ZU_RAUM_ID", "R1")
    End Function

    <Fact>
    Public Sub PowerIsCountTimesWatts()
        Dim doc = NewDoc()
        AddRoom(doc, "R1", 0, 0, 10, 10, "RAUM_TUERSCHILD_NUMMER", "101")
        Lamp(doc, "L1", "3x58W", "")
        Lamp(doc, "L2", "36w", "")
        Lamp(doc, "L3", "viel", "")
        ' L4 has no theme-field node and nothing is asserted on it, so the test only needs
        ' publishing to go on past it.
        Lamp(doc, "L4", "10w", "").AttachedObjects = Nothing
        PublishPlan(doc)
        Assert.Equal(174, Record("L1")("KM_PGES"))
        Assert.Equal(36, Record("L2")("KM_PGES"))
        ' "3x58W" gives 3 × 58 = 174 and "36w" gives 36 whatever the case of the unit; "viel"
        ' holds no number, so no power is published.
        Assert.False(Record("L3").ContainsKey("KM_PGES"))
    End Sub

    <Fact>
    Public Sub CircuitLetterChoosesTheBoardAndParenthesesSplitOffThePatchBoard()
        Dim doc = NewDoc()
        AddRoom(doc, "R1", 0, 0, 10, 10, "RAUM_TUERSCHILD_NUMMER", "101")
        ' The letter after the x in STKR picks the attribute: A reads AVVB and S reads SVVB. The
        ' part in parentheses is published as the patch board.
        Add(Of ISHGGroupInstance)(doc, 1002, "RB1", "E_RB", 5, 5, "RNR", "101", "RB", "Büro", "AVVB", "UV1(RV1)", "SVVB", "UV2")
        Lamp(doc, "LA", "", "xA.12b")
        Lamp(doc, "LS", "", "xS.3")
        Lamp(doc, "LQ", "", "xQ.3")
        PublishPlan(doc)

        Assert.Equal("UV1", Record("LA")("KMRB_VERT_JOIN"))
        Assert.Equal("RV1", Record("LA")("KMRB_VERT_RANGIER_JOIN"))
        ' "xA.12b" loses the letter behind the digits, giving "UV1xA.12"; Q matches neither
        ' attribute.
        Assert.Equal("UV1xA.12", Record("LA")("KMRB_VERT_STKROS_JOIN"))
        Assert.Equal("UV2", Record("LS")("KMRB_VERT_JOIN"))
        Assert.Equal("", Record("LS")("KMRB_VERT_RANGIER_JOIN"))
        Assert.Equal("keine Zuordnung möglich.", Record("LQ")("KMRB_VERT_JOIN"))
        Assert.Equal("101 (Büro)", Record("LA")("KMRB_VERT_STKROS_JOIN_RNRS"))
    End Sub

    <Fact>
    Public Sub DuplicateAndUnmatchedRoomsAndBlocksAreMarked()
        Dim doc = NewDoc()
        AddRoom(doc, "R1", 0, 0, 10, 10, "RAUM_TUERSCHILD_NUMMER", "101")
        AddRoom(doc, "R2", 10, 0, 20, 10, "RAUM_TUERSCHILD_NUMMER", "101")
        ' R1 and R2 share door number 101, and the third room has an empty RKVId.
        AddRoom(doc, "", 20, 0, 30, 10, "RAUM_TUERSCHILD_NUMMER", "103")
        Add(Of ISHGGroupInstance)(doc, 1002, "RB1", "E_RB", 5, 5, "RNR", "101", "RB", "Büro")
        Add(Of ISHGGroupInstance)(doc, 1002, "RB2", "E_RB", 6, 5, "RNR", "101", "RB", "Lager")
        ' RB1 and RB2 both carry RNR 101, and 999 belongs to no room.
        Add(Of ISHGGroupInstance)(doc, 1002, "RB9", "E_RB", 7, 5, "RNR", "999", "RB", "Keller")
        PublishPlan(doc)

        Assert.False(Record("R1").ContainsKey("RB_RNR_DOPPL"))
        ' Only the second room with 101 gets the message. R1, the first, keeps "Büro" from RB1 and
        ' is marked as having more than one room block.
        Assert.Equal("mehrfache Raumnummer vergeben (101)", Record("R2")("RB_RNR_DOPPL"))
        Assert.True(Record("R1").ContainsKey("KMRB_RNR_DOPPL"))
        Assert.Equal("Büro", Record("R1")("KMRB_RB"))
        Assert.True(Record("RB1").ContainsKey("KMRB_RoomId_Dopp"))
        Assert.True(Record("RB2").ContainsKey("KMRB_RoomId_Dopp"))
        Assert.True(Record("RB9").ContainsKey("KMRB_RoomId_Null"))
        Assert.False(Record("RB1").ContainsKey("KMRB_RoomId_Null"))
        ' The room with the empty RKVId publishes under the empty key.
        Assert.True(Record("").ContainsKey("RKV_RoomId_Null"))
    End Sub
End Class

''' <summary>
''' These plans carry a layer config, so the layer strategy publishes them; X1 and X2 have no theme
''' fields and must not stop publishing.
''' </summary>
Public Class LayerStrategyRulesTests
    ''' <summary>
    ''' A room whose AV and SV boards stand in two attributes, and the board blocks of the plan;
    ''' a light and a board block have no theme fields.
    ''' </summary>
    Private Shared Function NewPlan(template As String, ParamArray moreAvLayers() As String) As XMLDoc
        Dim doc = NewDoc(ownDir:=True)
        Dim config As New PropertyPublishConfig With {.ConfigType = "LAYER", .SymbSTKNRAtts = {"STKNR"}, .VerteilerBlockNames = {"UV_*"},
                                                      .VerteilerabgangTemplate = template, .VerteilerabgangSeparator = "."}
        ' The extra patterns join the AV net, so one layer can match two of its patterns.
        config.NetzLayer.Add(New NetzLayerConfig With {.Netz = "AV", .Layers = {"E_AV*"}.Concat(moreAvLayers).ToArray(), .RaumBlockVertNrAtt = "AV_VERTNR"})
        config.NetzLayer.Add(New NetzLayerConfig With {.Netz = "SV", .Layers = {"E_SV*"}, .RaumBlockVertNrAtt = "SV_VERTNR"})
        PropertyPublishConfig.SaveConfig(doc, config)
        AddRoom(doc, "R1", 0, 0, 10, 10, "RAUM_ID", "R1", "RAUM_TUERSCHILD_NUMMER", "101", "RAUM_BEZEICHNUNG", "Büro",
                "AV_VERTNR", "UV1(RV1)", "SV_VERTNR", "UV2")
        AddRoom(doc, "R2", 10, 0, 20, 10, "RAUM_ID", "R2", "AV_VERTNR", "UV9")
        Add(Of ISHGGroupInstance)(doc, 1004, "B1", "E_VERT", 1, 9, "VERTEILER_NUMMER", "UV1(RV1)").BlockName = "UV_Haupt"
        ' The lower-case block name still matches "UV_*": R1, whose boards stand in B1 and B2,
        ' gets no not-found record.
        Add(Of ISHGGroupInstance)(doc, 1004, "B2", "E_VERT", 2, 9, "VERTEILER_NUMMER", "UV2").BlockName = "uv_neben"
        Add(Of ISHGIcon)(doc, 223, "AV", "E_AV_Licht", 2, 2, "STKNR", "3.12a", "ZU_RAUM_ID", "R1")
        Add(Of ISHGIcon)(doc, 223, "SV", "E_SV_Licht", 3, 2, "STKNR", "4.1", "ZU_RAUM_ID", "R1")
        Add(Of ISHGIcon)(doc, 223, "SG", "E_AV_Schalter", 4, 2, "STKNR", "(5.1)", "ZU_RAUM_ID", "R1")
        Add(Of ISHGIcon)(doc, 223, "X1", "E_AV_Licht", 5, 2).AttachedObjects = Nothing
        Dim emptyBoard = Add(Of ISHGGroupInstance)(doc, 1004, "X2", "E_VERT", 3, 9)
        emptyBoard.BlockName = "UV_Leer"
        emptyBoard.AttachedObjects = Nothing
        PublishPlan(doc)
        Return doc
    End Function

    <Fact>
    Public Sub BoardNumberIsFoundThroughTheElementsLayer()
        NewPlan("")
        Assert.Equal("UV1(RV1)", Record("AV")("KM_VERTNR"))
        Assert.Equal("RV1", Record("AV")("KMRB_VERT_RANGIER_JOIN"))
        ' The board in angle brackets goes before the uncut STKNR "3.12a".
        Assert.Equal("<UV1>3.12a", Record("AV")("KMRB_VERT_STKR_JOIN"))
        Assert.Equal("UV2", Record("SV")("KM_VERTNR"))
        Assert.Equal("101 (Büro)", Record("SV")("KMRB_VERT_STKROS_JOIN_RNRS"))
    End Sub

    <Fact>
    Public Sub LayerMatchedByTwoPatternsOfOneNetIsPublished()
        NewPlan("", "E_AV_Licht")
        Assert.Equal("UV1(RV1)", Record("AV")("KM_VERTNR"))
    End Sub

    <Fact>
    Public Sub RoomBoardWithoutBlockIsReportedNotFound()
        NewPlan("")
        ' R2's board UV9 has no board block, so the room gets a not-found record under its name;
        ' both of R1's boards have blocks.
        Assert.Equal("UV9", Record("Raum R2")("KM_VERTNR_NOTFOUND"))
        Assert.Null(Record("Raum R1"))
    End Sub

    <Fact>
    Public Sub SwitchGroupKeepsOnlyTheBoard()
        NewPlan("")
        ' For "(5.1)", only "UV1" is kept, without the patch board RV1.
        Assert.Equal("UV1", Record("SG")("KM_VERTNR"))
        Assert.Equal("", Record("SG")("KMRB_VERT_RANGIER_JOIN"))
        Assert.False(Record("SG").ContainsKey("KMRB_VERT_RANGIER_JOIN_RNRS"))
    End Sub

    <Fact>
    Public Sub OutletFollowsTheTemplateWhereOneIsSet()
        NewPlan("")
        Assert.Equal("UV13.12", Record("AV")("KMRB_VERT_STKROS_JOIN"))
        NewPlan("{0}/{1}")
        ' The empty template joins "UV1" and "3.12" directly, while "{0}/{1}" puts a slash between
        ' them.
        Assert.Equal("UV1/3.12", Record("AV")("KMRB_VERT_STKROS_JOIN"))
    End Sub
End Class
