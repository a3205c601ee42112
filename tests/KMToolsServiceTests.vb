Imports ISH.Utilites

''' <summary>
''' Each test builds its own plan, starts the service the way the host would, and then reads what
''' the service published.
''' </summary>
Public Class KMToolsServiceTests
    ''' <summary>
    ''' Two rooms, a room block and two lights, one of them outside every room.
    ''' </summary>
    Private Function NewPlan(Optional ownDir As Boolean = False) As XMLDoc
        ' L1 at (12,2) lies in R2 and L2 at (40,40) lies in no room; RB1 at (5,5) lies in R1, and
        ' its RNR equals R1's door number 101.
        Dim doc = NewDoc(ownDir)
        AddRoom(doc, "R1", 0, 0, 10, 10, "RAUM_TUERSCHILD_NUMMER", "101", "RAUM_ID", "R1")
        AddRoom(doc, "R2", 10, 0, 20, 10, "RAUM_TUERSCHILD_NUMMER", "102", "RAUM_ID", "R2", "AV_VERTNR", "UV1")
        Add(Of ISHGGroupInstance)(doc, 1002, "RB1", "E_RB", 5, 5, "RNR", "101", "RB", "Büro", "AVVB", "UV1")
        Add(Of ISHGIcon)(doc, 223, "L1", "E_AV_Licht", 12, 2, "P", "3x58W", "STKR", "xA.12", "STKNR", "3.12", "ZU_RAUM_ID", "R2")
        Add(Of ISHGIcon)(doc, 223, "L2", "E_AV_Licht", 40, 40, "P", "36w", "STKR", "xA.13", "ZU_RAUM_ID", "")
        Add(Of ISHGPolyLine)(doc, 223, "Kabel", "E_AV_Licht", 3, 3, "P", "10w", "ZU_RAUM_ID", "R1")
        Return doc
    End Function

    ''' <summary>
    ''' Starts the service as the host does, for the customer TORLATIA or for nobody.
    ''' </summary>
    Private Function StartService(doc As XMLDoc, Optional customer As String = "TORLATIA") As KMToolsService
        ' Publications and providers live on shared singletons, so they are emptied first;
        ' otherwise a record left by an earlier test could satisfy the assertions.
        Clear()
        XMLProject.ActiveProject = New XMLProject("KMTools")
        PropertyService.Set(Of String)("RKVView.Costumer", customer)
        Dim service As New KMToolsService()
        service.XMLDocChanged(doc)
        Return service
    End Function

    <Fact>
    Public Sub PlanOpenPublishesThroughTheDefaultStrategy()
        Dim doc = NewPlan()
        StartService(doc)

        Dim provider = CType(PlugInManager.Instance.ElementsDataProviders("KMToolsData"), KMPlanTools.KMToolsDataProvider)
        Assert.IsType(Of DefaultStrategyProvider)(provider.CurrentProvider)
        ' 174 is 3 × 58 from the power text "3x58W"; R1 gets "Büro" because RB1's RNR matches R1's
        ' door number.
        Assert.Equal(174, Record("L1")("KM_PGES"))
        Assert.Equal("R2", Record("L1")("RKV_RoomId"))
        Assert.Equal("Büro", Record("R1")("KMRB_RB"))
        ' Kabel is a polyline on a light layer with gewerk 223, yet it is expected to get no
        ' record of its own.
        Assert.Null(Record("Kabel"))
        Assert.Equal("Eigenschaftenfärbung", PlugInManager.Instance.Publications.Last().Receiver)
        Assert.True(doc.GraphDoc.GraphEditmode)
        Assert.Equal(ISHGDocument.SnapModeEnum.Automatic, doc.GraphDoc.SnapMode)
    End Sub

    <Fact>
    Public Sub PlanBesideALayerConfigPublishesThroughTheLayerStrategy()
        ' SaveConfig puts the config file beside the plan, so the plan gets a folder of its own
        ' and the config cannot reach plans of other tests in the shared temp folder.
        Dim doc = NewPlan(ownDir:=True)
        ' The type is lower case here and "LAYER" in the rules tests, and both are expected to
        ' choose the layer strategy.
        Dim config As New PropertyPublishConfig With {.ConfigType = "layer", .SymbSTKNRAtts = {"STKNR"}}
        config.NetzLayer.Add(New NetzLayerConfig With {.Netz = "AV", .Layers = {"E_AV*"}, .RaumBlockVertNrAtt = "AV_VERTNR"})
        PropertyPublishConfig.SaveConfig(doc, config)

        StartService(doc)

        Dim provider = CType(PlugInManager.Instance.ElementsDataProviders("KMToolsData"), KMPlanTools.KMToolsDataProvider)
        Assert.IsType(Of LayerStrategyProvider)(provider.CurrentProvider)
        Assert.Equal("R2", Record("L1")("KM_ROOM_RKVID"))
        Assert.Equal("UV1", Record("L1")("KM_VERTNR"))
        ' With no outlet template, the board UV1 from R2's AV_VERTNR is joined straight to STKNR
        ' "3.12", giving "UV13.12".
        Assert.Equal("UV13.12", Record("L1")("KMRB_VERT_STKROS_JOIN"))
    End Sub

    <Fact>
    Public Sub ConfigOfAnotherTypeStillPublishesThroughTheDefaultStrategy()
        Dim doc = NewPlan(ownDir:=True)
        ' A config without a ConfigType does not switch the strategy.
        PropertyPublishConfig.SaveConfig(doc, New PropertyPublishConfig With {.SymbSTKNRAtts = {"STKNR"}})

        StartService(doc)

        Dim provider = CType(PlugInManager.Instance.ElementsDataProviders("KMToolsData"), KMPlanTools.KMToolsDataProvider)
        Assert.IsType(Of DefaultStrategyProvider)(provider.CurrentProvider)
        Assert.Equal(174, Record("L1")("KM_PGES"))
    End Sub

    <Fact>
    Public Sub DocumentChangeWithoutACurrentDocumentIsIgnored()
        Dim service = StartService(NewPlan())
        XMLDoc.CurrentXMLDoc = Nothing

        ' The test passes if this call returns without throwing.
        service.XMLDocChanged(Nothing)
    End Sub

    <Fact>
    Public Sub MoveSetsTheRoomOfTheElementAndPublishesAgain()
        Dim doc = NewPlan()
        StartService(doc)
        Dim lamp = doc.GraphDoc.GraphObjects.Cast(Of ISHGBase)().Single(Function(e) e.Name = "L2")
        ' Earlier records are dropped, so the assertions below see only what the move published:
        ' L2 and R1, but not R2.
        Published.Clear()

        ' The offsets (5 − 40, 5 − 40) carry L2 from (40,40) to (5,5), which is inside R1.
        doc.GraphDoc.Move(New ArrayList From {lamp}, 5 - lamp.X, 5 - lamp.Y)

        Assert.Equal("R1", ThemeFields(lamp)("ZU_RAUM_ID"))
        Assert.Equal("R1", Record("L2")("RKV_RoomId"))
        Assert.NotNull(Record("R1"))
        Assert.Null(Record("R2"))

        ' A further (50,50) carries it to (55,55), outside every room, so its room field is
        ' emptied.
        doc.GraphDoc.Move(New ArrayList From {lamp}, 50, 50)
        Assert.Equal("", ThemeFields(lamp)("ZU_RAUM_ID"))
    End Sub

    <Fact>
    Public Sub WithoutTheCustomerNothingIsRegisteredOrPublished()
        Dim doc = NewPlan()
        StartService(doc, "")

        ' With no customer, the provider registry, the publications and edit mode all stay
        ' untouched.
        Assert.Empty(PlugInManager.Instance.ElementsDataProviders)
        Assert.Empty(PlugInManager.Instance.Publications)
        Assert.False(doc.GraphDoc.GraphEditmode)
    End Sub
End Class
