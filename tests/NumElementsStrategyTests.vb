''' <summary>
''' Tests NumElementsStrategy01, which reads element numbers such as "UV1/1/A/x/03-05", whose fifth
''' segment is a single number or a range, and renumbers a list of NumberableElement when one
''' element gets a new number or count. NewList builds its elements from the strategy's own
''' GetNumberInt and GetRangeCount, so the list tests rely on the parsing rules asserted first. The
''' plan tests collect the numberable elements around a start light, connect them to a patch board,
''' and write numbers and connections back into theme fields.
''' </summary>
Public Class NumElementsStrategyTests
    Private ReadOnly m_Strategy As New NumElementsStrategy01 With {.Config = NewConfig()}

    Private Shared Function NewConfig() As PropertyPublishConfig
        ' The patch board in NewPlan has BlockName "RV_Block", which matches "RV_*". RVCON is the
        ' theme field that receives the connection when the list is written.
        Dim config As New PropertyPublishConfig With {.SymbSTKNRAtts = {"STKNR"}, .RvBlockNamesArr = {"RV_*"}, .NumElementsRvConnectionAttributeName = "RVCON"}
        config.NetzLayer.Add(New NetzLayerConfig With {.Netz = "AV", .Layers = {"E_AV*"}, .RaumBlockVertNrAtt = "AVVB"})
        config.NetzLayer.Add(New NetzLayerConfig With {.Netz = "SV", .Layers = {"E_SV*"}, .RaumBlockVertNrAtt = "SVVB"})
        Return config
    End Function

    ''' <summary>
    ''' Numbered elements on one base number; Nothing stands for an element without a number.
    ''' </summary>
    Private Function NewList(ParamArray numbers() As String) As List(Of NumberableElement)
        ' An element without a number gets "??", for which GetNumberInt gives Nothing; Count stays
        ' Nothing for single numbers.
        Return numbers.Select(Function(n, i) New NumberableElement(New ISHGIcon With {.Name = "E" & i}, "UV1/1/A/x/" & If(n, "??"),
                                                                    Nothing, m_Strategy.GetNumberInt("UV1/1/A/x/" & If(n, "??"))) With {
                                  .Count = m_Strategy.GetRangeCount("UV1/1/A/x/" & If(n, "??"))}).ToList()
    End Function

    Private Shared Function Numbers(list As List(Of NumberableElement)) As String()
        ' The prefix "UV1/1/A/x/" is ten characters long, so only the number part such as "02-04"
        ' is left.
        Return list.Select(Function(e) e.StkNr.Substring(10)).ToArray()
    End Function

    <Fact>
    Public Sub NumberTextsOfSingleNumbersAndRanges()
        Assert.Equal("07", m_Strategy.GetNumberStr("UV1/1/A/x/07"))
        Assert.Equal("03-05", m_Strategy.GetNumberStr("UV1/1/A/x/03-05"))
        Assert.Equal(7, m_Strategy.GetNumberInt("UV1/1/A/x/07"))
        Assert.Equal(3, m_Strategy.GetNumberInt("UV1/1/A/x/03-05"))
        Assert.Null(m_Strategy.GetNumberInt("UV1/1/A/x/??"))
        Assert.False(m_Strategy.IsRange("UV1/1/A/x/07"))
        Assert.True(m_Strategy.IsRange("UV1/1/A/x/03-05"))
        ' "03-05" covers 5 − 3 + 1 = 3 numbers. "05-05", a single number and a text without a
        ' fifth segment all give Nothing.
        Assert.Equal(3, m_Strategy.GetRangeCount("UV1/1/A/x/03-05"))
        Assert.Null(m_Strategy.GetRangeCount("UV1/1/A/x/05-05"))
        Assert.Null(m_Strategy.GetRangeCount("UV1/1/A/x/07"))
        Assert.Null(m_Strategy.GetRangeCount("UV1/12345"))
    End Sub

    <Fact>
    Public Sub SameBaseNumberIgnoresTheFourthSegment()
        Assert.True(m_Strategy.IsSameSTK("UV1/1/A/x/01", "UV1/1/A/y/05-06"))
        Assert.False(m_Strategy.IsSameSTK("UV1/1/A/x/01", "UV1/2/A/x/01"))
        Assert.False(m_Strategy.IsSameSTK("", "UV1/1/A/x/01"))
    End Sub

    <Fact>
    Public Sub MaxNumberCountsRangesToTheirEnd()
        ' The range "04-06" reaches 6, the unnumbered element is skipped, and an empty list gives
        ' 0.
        Assert.Equal(6, m_Strategy.GetMaxNumber(NewList("01", "04-06", Nothing, "03")))
        Assert.Equal(0, m_Strategy.GetMaxNumber(NewList()))
    End Sub

    <Fact>
    Public Sub NewNumberShiftsTheNumbersAboveIt()
        Dim list = NewList("01", "02", "03", Nothing)
        ' Giving the unnumbered element 2 lifts the old 02 and 03 to 03 and 04.
        m_Strategy.UpdateNumberableElement(list(3), list, 2, 1)
        Assert.Equal({"01", "03", "04", "02"}, Numbers(list))
        Assert.Equal("02", list(3).NumberStr)
    End Sub

    <Fact>
    Public Sub MoveClosesTheOldGapAndOpensTheNewOne()
        Dim list = NewList("01", "02", "03", "04", "05")
        ' Taking 02 out lowers 03, 04 and 05 to 02, 03 and 04; putting it in at 4 lifts that 04
        ' back to 05, so only the two elements between move down.
        m_Strategy.UpdateNumberableElement(list(1), list, 4, 1)
        Assert.Equal({"01", "04", "02", "03", "05"}, Numbers(list))
    End Sub

    <Fact>
    Public Sub CountChangeShiftsTheRest()
        Dim list = NewList("01", "02", "03")
        ' Widening 02 to three numbers makes it "02-04" and pushes 03 up by two, to 05.
        m_Strategy.UpdateNumberableElement(list(1), list, 2, 3)
        Assert.Equal({"01", "02-04", "05"}, Numbers(list))
        Assert.Equal(3, list(1).Count)
    End Sub

    <Fact>
    Public Sub NewNumberWithACountOpensOneGapOnly()
        Dim list = NewList("01", "02", Nothing)
        ' The gap opened at 2 is three wide, so the old 02 moves only once, by three, to 05.
        m_Strategy.UpdateNumberableElement(list(2), list, 2, 3)
        Assert.Equal({"01", "05", "02-04"}, Numbers(list))

        list = NewList("01", "02", "03", "04")
        ' Removing 01 lowers the rest to 01, 02 and 03; a gap of two at 3 then lifts that 03 to
        ' 05.
        m_Strategy.UpdateNumberableElement(list(0), list, 3, 2)
        Assert.Equal({"03-04", "01", "02", "05"}, Numbers(list))
    End Sub

    <Fact>
    Public Sub NothingMarksAnElementNotNumberable()
        Dim list = NewList("01", "02")
        m_Strategy.UpdateNumberableElement(list(1), list, Nothing, Nothing)
        Assert.Null(list(1).NumberInt)
        Assert.Equal("", list(1).StkNr)
        Assert.Equal("", list(1).NumberStr)
    End Sub

    ''' <summary>
    ''' A room with board "UV1(3)", its patch board, and lights of the AV net around it.
    ''' </summary>
    Private Function NewPlan(ByRef start As ISHGBase, ByRef patchBoard As ISHGBase) As XMLDoc
        Dim doc = NewDoc()
        AddRoom(doc, "R1", 0, 0, 10, 10, "RAUM_TUERSCHILD_NUMMER", "101", "AVVB", "UV1(3)")
        ' L1 lies in R1, whose AVVB holds "UV1(3)"; L2 shares L1's base number but names no room.
        start = Add(Of ISHGGroupInstance)(doc, 223, "L1", "E_AV_Licht", 1, 1, "STKNR", "UV1/1/A/x/01", "ZU_RAUM_ID", "R1")
        Add(Of ISHGGroupInstance)(doc, 223, "L2", "E_AV_Licht", 2, 1, "STKNR", "UV1/1/A/y/02-03", "ZU_RAUM_ID", "")
        ' L3 to L6 each differ from L1 in one point (net, gewerk, base number, or a layer matching
        ' no net), and none of them is expected in L1's list.
        Add(Of ISHGGroupInstance)(doc, 223, "L3", "E_SV_Licht", 3, 1, "STKNR", "UV1/1/A/x/04")
        Add(Of ISHGGroupInstance)(doc, 1004, "L4", "E_AV_Licht", 4, 1, "STKNR", "UV1/1/A/x/05")
        Add(Of ISHGGroupInstance)(doc, 223, "L5", "E_AV_Licht", 5, 1, "STKNR", "UV2/1/A/x/06")
        Add(Of ISHGGroupInstance)(doc, 223, "L6", "ANDERS", 6, 1, "STKNR", "UV1/1/A/x/07")
        patchBoard = Add(Of ISHGGroupInstance)(doc, 223, "RV", "E_AV_RV", 9, 9, "STKNR", "UV1/RV/7(3)")
        patchBoard.BlockName = "RV_Block"
        Return doc
    End Function

    <Fact>
    Public Sub NumberableElementsShareGewerkNetAndBaseNumber()
        Dim start As ISHGBase = Nothing, patchBoard As ISHGBase = Nothing
        NewPlan(start, patchBoard)
        Assert.True(m_Strategy.IsElementNumberable(start))

        Dim list = m_Strategy.GetNumberableElements(start)

        Assert.Equal({"L1", "L2"}, list.Select(Function(e) e.Element.Name))
        Assert.Equal("101", list(0).TSNR)
        ' L2 names no room, so it has no door number and no patch board; "02-03" gives it number 2
        ' and count 2.
        Assert.Null(list(1).TSNR)
        Assert.Equal(2, list(1).NumberInt)
        Assert.Equal(2, list(1).Count)
        Assert.Same(patchBoard, list(0).RvElement)
        Assert.Equal("UV1/RV/7(3)", list(0).RvElementName)
        Assert.Null(list(1).RvElement)
    End Sub

    <Fact>
    Public Sub ConnectingTakesThePatchBoardFoundThroughTheRoom()
        Dim start As ISHGBase = Nothing, patchBoard As ISHGBase = Nothing
        NewPlan(start, patchBoard)
        Dim list = m_Strategy.GetNumberableElements(start)

        m_Strategy.ConnectToRV(list(0))
        ' The connection keeps the text after the last slash of the patch board's number
        ' "UV1/RV/7(3)".
        Assert.Equal("7(3)", list(0).ConnectedToRV)
        ' L2 has no patch board, so connecting it throws.
        Assert.Throws(Of InvalidOperationException)(Sub() m_Strategy.ConnectToRV(list(1)))
        m_Strategy.DisconnectFromRV(list(0))
        Assert.Equal("", list(0).ConnectedToRV)
    End Sub

    <Fact>
    Public Sub WritingPutsNumberAndConnectionIntoTheElement()
        Dim start As ISHGBase = Nothing, patchBoard As ISHGBase = Nothing
        NewPlan(start, patchBoard)
        Dim list = m_Strategy.GetNumberableElements(start)
        m_Strategy.UpdateNumberableElement(list(1), list, 2, 1)
        m_Strategy.ConnectToRV(list(0))

        m_Strategy.WriteNumberableList(list)

        ' The new number keeps L2's own fourth segment, y.
        Assert.Equal("UV1/1/A/y/02", ThemeFields(list(1).Element)("STKNR"))
        Assert.Equal("UV1/1/A/x/01", ThemeFields(start)("STKNR"))
        Assert.Equal("7(3)", ThemeFields(start)("RVCON"))
        ' After writing, the document no longer drops change notifications.
        Assert.False(start.Document.DropNotifySubscribers)
    End Sub
End Class
