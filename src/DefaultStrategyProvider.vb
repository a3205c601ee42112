' Publishes property sets for elements, rooms and KMRB blocks through the plug-in manager, built
' from their theme-field values. PublishData first indexes rooms by truncated room number and by
' RKVId, groups the GewerkID 1002 blocks by their RNR field and attaches elements to rooms through
' ZU_RAUM_ID. It then walks the rooms and publishes each attached element with room data, power
' and distributor joins, followed by one set per room that carries matching or problem flags.
' Three dictionaries hold shared PropertyValue instances that collect lists across all rooms, so
' the same instance is handed to every element sharing a key. MarkElRoomBlocksWithProblems runs
' last to flag KMRB blocks that match no room or share an RNR, and a final call carries no name
' and no values.
Imports ISH
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.PlugInLib
Imports ISH.XMLStructure

Public Class DefaultStrategyProvider
    Inherits BaseStrategyProvider

    ''' <summary>
    ''' Builds all lookups first, then publishes per element and per room, and only then checks the
    ''' KMRB groups; each later loop reads dictionaries filled by the earlier ones, so the loops
    ''' cannot be reordered.
    ''' </summary>
    Public Overrides Sub PublishData(rooms As IEnumerable(Of ISHGBase), elements As IEnumerable(Of ISHGBase))
        Dim dicRoomIdBlock As New Dictionary(Of String, List(Of ISHGBase))
        Dim lElementsWithoutRoom As New List(Of ISHGBase)
        ' These three collect values across all rooms and elements, keyed by distributor strings,
        ' so they live outside the room loop.
        Dim dicRoomStkrosVertValues As New Dictionary(Of String, PropertyValue)
        Dim dicRoomVertRangierValue As New Dictionary(Of String, PropertyValue)
        Dim dicRoomAbgangRangierValues As New Dictionary(Of String, PropertyValue)
        ' Maps each room number (first eight characters) to the first room seen with it; later
        ' rooms with the same number go into dicRkvRoomNrDoubles, keyed by their RKVId.
        Dim dicRoomByRoomNr As New Dictionary(Of String, ISHGBase)
        ' Holds the first room per RKVId and is used only to test whether an element's ZU_RAUM_ID
        ' names a known room.
        Dim dicLinesByRkvId As New Dictionary(Of String, ISHGPolyLine)
        Dim dicRkvRoomNrDoubles As New Dictionary(Of String, String)

        For Each room As ISHGBase In rooms
            ' Null rooms and rooms without theme-field values are left out of both lookups.
            If room IsNot Nothing AndAlso CType(room.AttachedObjects, ISHGraphNode).ThemeFieldValues IsNot Nothing Then
                Dim RoomNr As String = If(CType(room.AttachedObjects, ISHGraphNode).ThemeFieldValues("RAUM_TUERSCHILD_NUMMER") Is Nothing, "", CType(room.AttachedObjects, ISHGraphNode).ThemeFieldValues("RAUM_TUERSCHILD_NUMMER").ToString())
                ' Room numbers are cut to their first eight characters, e.g. "12345678AB" becomes
                ' "12345678", so rooms that differ only after that count as duplicates and match
                ' the same RNR.
                If RoomNr <> String.Empty AndAlso RoomNr.Length >= 8 Then
                    RoomNr = RoomNr.Substring(0, 8)
                End If

                If RoomNr <> String.Empty Then
                    'liste befüllen mit rkvs zu rnr
                    If Not dicRoomByRoomNr.ContainsKey(RoomNr) Then
                        dicRoomByRoomNr.Add(RoomNr, room)
                    Else
                        ' The first room keeps the number; each later room is recorded once by its
                        ' RKVId together with the shared number, which is later published as
                        ' RB_RNR_DOPPL.
                        If Not dicRkvRoomNrDoubles.ContainsKey(room.RKVId) Then
                            dicRkvRoomNrDoubles.Add(room.RKVId, RoomNr)
                        End If
                    End If
                End If

                ' Only the first room per RKVId is kept.
                If room.RKVId <> String.Empty Then
                    If Not dicLinesByRkvId.ContainsKey(room.RKVId) Then
                        dicLinesByRkvId.Add(room.RKVId, room)
                    End If
                End If
            End If
        Next

        Dim dicRnrKmrb As New Dictionary(Of String, List(Of ISHTypeDescriptor))
        ' Groups the GewerkID 1002 blocks with a non-empty RNR by that value; the RNR is used as
        ' is, so a block matches a room only when it equals the truncated room number.
        For Each kmrb In (From block As ISHGBase In elements
                         Select tfv = CType(block.AttachedObjects, ISHGraphNode)?.ThemeFieldValues, block
                         Where block.GewerkID = 1002 AndAlso
                               tfv IsNot Nothing AndAlso
                               tfv("RNR").ToString <> String.Empty)

            Dim sRnr As String = kmrb.tfv("RNR").ToString

            If Not dicRnrKmrb.ContainsKey(sRnr) Then dicRnrKmrb.Add(sRnr, New List(Of ISHTypeDescriptor))

            dicRnrKmrb(sRnr).Add(kmrb.tfv)
        Next

        'Fensterflächen (Elemente) den Räumen zuweisen mit "ZU_RAUM_ID"
        For Each block As ISHGBase In elements
            ' Elements without an attached node or theme values are skipped; those whose
            ' ZU_RAUM_ID is empty or names no known RKVId go to lElementsWithoutRoom instead of a
            ' room's list.
            If block.AttachedObjects IsNot Nothing Then
                'Elementwerte
                Dim elementTFV As ISHTypeDescriptor = CType(block.AttachedObjects, ISHGraphNode).ThemeFieldValues
                If elementTFV IsNot Nothing Then
                    Dim raumID As String = CType(elementTFV("ZU_RAUM_ID"), String)
                    If raumID <> String.Empty AndAlso dicLinesByRkvId.ContainsKey(raumID) Then
                        If Not dicRoomIdBlock.ContainsKey(raumID) Then dicRoomIdBlock.Add(raumID, New List(Of ISHGBase))

                        dicRoomIdBlock(raumID).Add(block)
                    Else
                        lElementsWithoutRoom.Add(block)
                    End If
                End If
            End If
        Next

        ' Rooms with an RKVId get element and room sets here; rooms with an empty or Nothing RKVId
        ' only get the missing-key notice in the Else branch.
        For Each raum As ISHGBase In rooms
            If raum.RKVId <> String.Empty Then
                Dim roomTFV As ISHTypeDescriptor = CType(raum.AttachedObjects, ISHGraphNode).ThemeFieldValues
                Dim dicPVals As Dictionary(Of String, PropertyValue)
                Dim pVal As PropertyValue
                Dim kmrbTvf As ISHTypeDescriptor = Nothing
                Dim hasMultipleKMRB As Boolean = False

                If roomTFV IsNot Nothing AndAlso roomTFV("RAUM_TUERSCHILD_NUMMER") <> String.Empty Then
                    Dim rnr As String = CType(roomTFV("RAUM_TUERSCHILD_NUMMER"), String)

                    If rnr <> String.Empty AndAlso rnr.Length >= 8 Then
                        rnr = rnr.Substring(0, 8)
                    End If
                    ' Only the first descriptor of an RNR group supplies data; hasMultipleKMRB
                    ' records that others were ignored.
                    If dicRnrKmrb.ContainsKey(rnr) Then
                        kmrbTvf = dicRnrKmrb(rnr)(0)
                        hasMultipleKMRB = dicRnrKmrb(rnr).Count > 1
                    End If
                End If

                'Fenster etc.
                If dicRoomIdBlock.ContainsKey(raum.RKVId) Then
                    Dim lVals As List(Of ISHGBase) = dicRoomIdBlock(raum.RKVId)

                    For Each lBlock As ISHGBase In lVals
                        ' Each element gets a fresh dictionary, published under the element's name
                        ' at the end of this iteration.
                        dicPVals = New Dictionary(Of String, PropertyValue)

                        Dim lTFV As ISHTypeDescriptor = CType(lBlock.AttachedObjects, ISHGraphNode).ThemeFieldValues
                        Dim pValue As String = lTFV("P")

                        ' P is read as count x watts or as watts alone, lowercased with a trailing
                        ' w dropped: "2x58W" gives 2 * 58 = 116 and "36w" gives 1 * 36. A failed
                        ' parse sets that part to 0, so KM_PGES is then left out.
                        If pValue <> String.Empty Then
                            pValue = pValue.ToLower()
                            Dim lCount As Integer = 1
                            Dim lWatts As Integer = 0

                            If pValue.Contains("x") Then
                                Integer.TryParse(pValue.Substring(0, pValue.IndexOf("x")), lCount)
                                Integer.TryParse(pValue.Substring(pValue.IndexOf("x") + 1).TrimEnd("w"c), lWatts)
                            Else
                                Integer.TryParse(pValue.TrimEnd("w"c), lWatts)
                            End If

                            If lCount > 0 AndAlso lWatts > 0 Then
                                pVal = New PropertyValue("KM_PGES", lCount * lWatts, "Gesamtleistung", "Themenfelder", "", GetType(Integer).FullName)
                                dicPVals.Add(pVal.Name, pVal)
                            End If
                        End If

                        ' Room identity and texts are copied onto every element of the room.
                        pVal = New PropertyValue("RKV_RoomId", raum.RKVId, "Rkv-Id", "Raumdaten", "", GetType(String).FullName)
                        dicPVals.Add(pVal.Name, pVal)

                        pVal = New PropertyValue("RKV_RoomNr", roomTFV("RAUM_TUERSCHILD_NUMMER"), "Raumnummer", "Raumdaten", "", GetType(String).FullName)
                        dicPVals.Add(pVal.Name, pVal)

                        pVal = New PropertyValue("RKV_RoomBeu", roomTFV("RAUM_BEZEICHNUNG"), "Raumbezeichnung", "Raumdaten", "", GetType(String).FullName)
                        dicPVals.Add(pVal.Name, pVal)

                        pVal = New PropertyValue("KM_ROOM_ZUS1", roomTFV("ZUSATZINFORMATION_1"), "ZUSATZINFORMATION_1", "Raumdaten", "", GetType(String).FullName)
                        dicPVals.Add(pVal.Name, pVal)
                        pVal = New PropertyValue("KM_ROOM_ZUS2", roomTFV("ZUSATZINFORMATION_2"), "ZUSATZINFORMATION_2", "Raumdaten", "", GetType(String).FullName)
                        dicPVals.Add(pVal.Name, pVal)
                        pVal = New PropertyValue("KM_ROOM_ZUS3", roomTFV("ZUSATZINFORMATION_3"), "ZUSATZINFORMATION_3", "Raumdaten", "", GetType(String).FullName)
                        dicPVals.Add(pVal.Name, pVal)

                        If kmrbTvf IsNot Nothing Then
                            ' Adds one KMRB_ entry per theme field of the block; Dictionary.Add
                            ' throws on a repeated key, so no field may yield the name of a KMRB_
                            ' entry added below.
                            PublishEELRBData(kmrbTvf, dicPVals)
                        End If

                        Dim stkr As String = lTFV("STKR")

                        'Elektrik Verteiler & Stkr Infos
                        If kmrbTvf IsNot Nothing AndAlso stkr <> String.Empty AndAlso stkr.Length > 2 Then
                            Dim vertJoin As String
                            Dim vertJoinRangierSTROS As String = ""
                            Dim vertJoinSTROS As String

                            Select Case stkr.Substring(1, 1)
                                Case "A"
                                    vertJoin = CType(kmrbTvf("AVVB"), String)
                                Case "S"
                                    vertJoin = CType(kmrbTvf("SVVB"), String)
                                Case "N"
                                    vertJoin = CType(kmrbTvf("NSEVB"), String)
                                Case "E"
                                    vertJoin = CType(kmrbTvf("EDV1VB"), String)
                                Case "U"
                                    vertJoin = CType(kmrbTvf("USVVB"), String)
                                Case Else
                                    vertJoin = "keine Zuordnung möglich."
                            End Select
                            ' The unsplit value is kept as the key for the rangier list below.
                            vertJoinSTROS = vertJoin

                            'Rangierverteiler getrennt werden
                            If vertJoin.Contains("(") AndAlso vertJoin.Contains(")") Then
                                vertJoinRangierSTROS = vertJoin.Substring(vertJoin.IndexOf("(") + 1).Replace(")", "")
                                vertJoin = vertJoin.Substring(0, vertJoin.IndexOf("("))
                            End If

                            pVal = New PropertyValue("KMRB_VERT_JOIN", vertJoin, "Verteiler", "ELEKTRO_RB", "", GetType(String).FullName)
                            dicPVals.Add(pVal.Name, pVal)

                            ' Joined without a separator, e.g. "UV1" & "1A3.12a" gives
                            ' "UV11A3.12a".
                            pVal = New PropertyValue("KMRB_VERT_STKR_JOIN", vertJoin & stkr, "Stromkreis/Schaltgruppe", "ELEKTRO_RB", "", GetType(String).FullName)
                            dicPVals.Add(pVal.Name, pVal)

                            pVal = New PropertyValue("KMRB_VERT_RANGIER_JOIN", vertJoinRangierSTROS, "Rangierverteiler", "ELEKTRO_RB", "", GetType(String).FullName)
                            dicPVals.Add(pVal.Name, pVal)

                            ' The same join with any group suffix removed: "1A3.12a" becomes
                            ' "1A3.12", giving "UV11A3.12".
                            Dim stkrosvert As String = vertJoin & GetSTKROhneGruppe(stkr)
                            pVal = New PropertyValue("KMRB_VERT_STKROS_JOIN", stkrosvert, "Verteilerabgang", "ELEKTRO_RB", "", GetType(String).FullName)
                            dicPVals.Add(pVal.Name, pVal)

                            'RNR & RB Array
                            Dim vVertStkrOhneRaum As String = kmrbTvf("RNR") & " (" & kmrbTvf("RB") & ")"

                            ' KMRB_VERT_STKROS_JOIN_RNRS
                            If Not dicRoomStkrosVertValues.ContainsKey(stkrosvert) Then
                                pVal = New PropertyValue("KMRB_VERT_STKROS_JOIN_RNRS", "", "Verteilerabgang Räume", "ELEKTRO_RB", "", GetType(String).FullName)
                                dicRoomStkrosVertValues.Add(stkrosvert, pVal)
                                dicRoomStkrosVertValues(stkrosvert).Value = vVertStkrOhneRaum
                            Else
                                pVal = dicRoomStkrosVertValues(stkrosvert)
                                If Not Split(dicRoomStkrosVertValues(stkrosvert).Value.ToString, " | ").Contains(vVertStkrOhneRaum) Then
                                    dicRoomStkrosVertValues(stkrosvert).Value &= " | " & vVertStkrOhneRaum
                                End If
                            End If
                            dicPVals.Add(pVal.Name, pVal)

                            'RangierverteilerRNRArray
                            Dim vVertRangierRNRs As String = kmrbTvf("RNR") & " (" & kmrbTvf("RB") & ")"

                            ' KMRB_VERT_RANGIER_JOIN_RNRS
                            If Not dicRoomVertRangierValue.ContainsKey(vertJoinSTROS) Then
                                pVal = New PropertyValue("KMRB_VERT_RANGIER_JOIN_RNRS", "", "Rangierverteiler Räume", "VERTEILER", "", GetType(String).FullName)
                                dicRoomVertRangierValue.Add(vertJoinSTROS, pVal)
                                dicRoomVertRangierValue(vertJoinSTROS).Value = vVertRangierRNRs
                            Else
                                pVal = dicRoomVertRangierValue(vertJoinSTROS)
                                If Not Split(dicRoomVertRangierValue(vertJoinSTROS).Value.ToString, " | ").Contains(vVertRangierRNRs) Then
                                    dicRoomVertRangierValue(vertJoinSTROS).Value &= " | " & vVertRangierRNRs
                                End If
                            End If
                            ' The rangier part is derived from the key alone, so for a key without
                            ' brackets this list is cleared on every pass and stays empty.
                            If vertJoinRangierSTROS = "" Then                           'z.B.: NSEAV
                                dicRoomVertRangierValue(vertJoinSTROS).Value = ""
                            End If
                            dicPVals.Add(pVal.Name, pVal)

                            'Verteilerabgang Übersicht
                            If Not dicRoomAbgangRangierValues.ContainsKey(stkrosvert) Then
                                pVal = New PropertyValue("KMRB_VERT_ABGAGRANGIER_JOIN_RNRS", "", "Verteilerabgang Rangierverteiler", "VERTEILER", "", GetType(String).FullName)
                                dicRoomAbgangRangierValues.Add(stkrosvert, pVal)
                                dicRoomAbgangRangierValues(stkrosvert).Value = vertJoinRangierSTROS
                            Else
                                pVal = dicRoomAbgangRangierValues(stkrosvert)
                                If Not dicRoomAbgangRangierValues(stkrosvert).Value.ToString.Contains(vertJoinRangierSTROS) Then
                                    dicRoomAbgangRangierValues(stkrosvert).Value &= " | " & vertJoinRangierSTROS
                                End If
                            End If
                            dicPVals.Add(pVal.Name, pVal)
                        End If

                        PMan.PublishInformation("GarlaRen.LROOEDataCollector",
                                                SourcePlugIn,
                                                lBlock.Name,
                                                dicPVals)
                    Next 'block
                End If  'ZU_RAUM_ID

                ' Room-level set, published under the RKVId.
                dicPVals = New Dictionary(Of String, PropertyValue)

                'EL Zuordnung
                If kmrbTvf IsNot Nothing Then
                    PublishEELRBData(kmrbTvf, dicPVals)
                Else
                    pVal = New PropertyValue("KMRB_RBNULL", "keine Zuordnung gefunden", "Zuordnung", "Elektro Raumblock", "", GetType(String).FullName)
                    dicPVals.Add(pVal.Name, pVal)
                End If
                If hasMultipleKMRB Then
                    pVal = New PropertyValue("KMRB_RNR_DOPPL", "mehrfache Übereinstimmung gefunden", "Zuordnung", "Elektro Raumblock", "", GetType(String).FullName)
                    dicPVals.Add(pVal.Name, pVal)
                End If

                'Rnr Doppel
                If dicRkvRoomNrDoubles.ContainsKey(raum.RKVId) Then
                    pVal = New PropertyValue("RB_RNR_DOPPL", "mehrfache Raumnummer vergeben (" & dicRkvRoomNrDoubles(raum.RKVId) & ")", "Raumnummer", "Raumdaten Prüfung", "", GetType(String).FullName)
                    dicPVals.Add(pVal.Name, pVal)
                End If

                ' This set can be empty only when the KMRB block has no theme fields and no flag
                ' applies.
                If dicPVals.Count > 0 Then
                    PMan.PublishInformation("GarlaRen.LROOEDataCollector",
                                            SourcePlugIn,
                                            raum.RKVId,
                                            dicPVals)
                End If
            Else
                ' Published under the room's empty or Nothing RKVId, so all such rooms share one
                ' name.
                Dim dicPVals As New Dictionary(Of String, PropertyValue)
                Dim pVal As New PropertyValue("RKV_RoomId_Null", "kein Raumschlüssel vergeben", "Aufbereitung", "Raumdaten", "", GetType(String).FullName)
                dicPVals.Add(pVal.Name, pVal)

                PMan.PublishInformation("GarlaRen.LROOEDataCollector",
                                        SourcePlugIn,
                                        raum.RKVId,
                                        dicPVals)
            End If
        Next 'room

        ' Runs after all rooms, using the RNR groups and the first-room-per-number lookup built
        ' above.
        MarkElRoomBlocksWithProblems(dicRnrKmrb, dicRoomByRoomNr)

        ' Last call, made with no name and no values.
        PMan.PublishInformation("Eigenschaftenfärbung", SourcePlugIn, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Every key of the graph node's theme-field collection becomes KMRB_ plus the key, valued
    ''' through the descriptor's indexer; CallerClass must be an ISHGraphNode or the cast throws.
    ''' </summary>
    Private Sub PublishEELRBData(tvf As ISHTypeDescriptor, pVals As Dictionary(Of String, PropertyValue))
        Dim graphNode As ISHGraphNode = CType(tvf.CallerClass, ISHGraphNode)

        For Each key As String In graphNode.ThemeFieldValColl.Keys
            Dim pVal As New PropertyValue("KMRB_" & key,
                                          tvf(key),
                                          key,
                                          "ELEKTRO_RB",
                                          "",
                                          GetType(String).FullName)
            pVals.Add(pVal.Name, pVal)
        Next
    End Sub

    ''' <summary>
    ''' Collects flags per element name and publishes each element's set once, after both checks, so
    ''' an element can carry both flags.
    ''' </summary>
    Private Sub MarkElRoomBlocksWithProblems(tKMRBDicByRNR As Dictionary(Of String, List(Of ISHTypeDescriptor)),
                                             tRoomRNRDic As Dictionary(Of String, ISHGBase))
        Dim kmrbInfos As New Dictionary(Of String, Dictionary(Of String, PropertyValue))
        Dim pVal As PropertyValue

        For Each KmrbRnr As String In tKMRBDicByRNR.Keys
            ' An RNR with no room of that truncated number: each block in the group gets
            ' KMRB_RoomId_Null.
            If Not tRoomRNRDic.ContainsKey(KmrbRnr) Then
                For Each tvf As ISHTypeDescriptor In tKMRBDicByRNR(KmrbRnr)
                    Dim elementName As String = BaseElementFromTypeDesc(tvf).Name

                    If Not kmrbInfos.ContainsKey(elementName) Then kmrbInfos.Add(elementName, New Dictionary(Of String, PropertyValue))

                    pVal = New PropertyValue("KMRB_RoomId_Null", "keine Übereinstimmung gefunden", "Zuordnung", "Elektro Raumblock", "", GetType(String).FullName)
                    kmrbInfos(elementName).Add(pVal.Name, pVal)
                Next
            End If

            ' An RNR shared by several blocks: each gets KMRB_RoomId_Dopp. Two blocks of one group
            ' with the same element name would repeat a key and make Add throw.
            If tKMRBDicByRNR(KmrbRnr).Count > 1 Then
                For Each tvf As ISHTypeDescriptor In tKMRBDicByRNR(KmrbRnr)
                    Dim elementName As String = BaseElementFromTypeDesc(tvf).Name

                    If Not kmrbInfos.ContainsKey(elementName) Then kmrbInfos.Add(elementName, New Dictionary(Of String, PropertyValue))

                    pVal = New PropertyValue("KMRB_RoomId_Dopp", "mehrfache Übereinstimmung gefunden", "Zuordnung", "Elektro Raumblock", "", GetType(String).FullName)
                    kmrbInfos(elementName).Add(pVal.Name, pVal)
                Next
            End If
        Next

        For Each k As String In kmrbInfos.Keys
            PMan.PublishInformation("GarlaRen.LROOEDataCollector", SourcePlugIn, k, kmrbInfos(k))
        Next
    End Sub

    ''' <summary>
    ''' Keeps STKR up to and including the first dot, plus the digits right after it, stopping at
    ''' the first character outside ASCII 48 to 57: "1A3.12a" gives "1A3.12". Without a dot IndexOf
    ''' returns -1, so only the leading digits remain, e.g. "1A3" gives "1".
    ''' </summary>
    Private Function GetSTKROhneGruppe(stkr As String) As String
        Dim lNenner() As Char = stkr.Substring(stkr.IndexOf(".") + 1).ToCharArray

        Dim vertStkrOs As String = stkr.Substring(0, stkr.IndexOf(".") + 1)
        For i = 0 To lNenner.Length - 1
            If Asc(lNenner(i)) <= 47 OrElse
               Asc(lNenner(i)) >= 58 Then
                Exit For
            Else
                vertStkrOs &= lNenner(i)
            End If
        Next

        Return vertStkrOs
    End Function

    ''' <summary>
    ''' Returns the GElement of the graph node behind the descriptor, whose name serves as the
    ''' publish name for the flags.
    ''' </summary>
    Private Function BaseElementFromTypeDesc(tydesc As ISHTypeDescriptor) As ISHGBase
        Dim graphNode As ISHGraphNode = CType(tydesc.CallerClass, ISHGraphNode)

        Return graphNode.GElement
    End Function

End Class
