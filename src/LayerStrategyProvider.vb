Imports ISH
Imports ISH.XMLStructure
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.PlugInLib

''' <summary>
''' Publishes room, distribution-board and circuit data per element, finding the room attribute
''' that holds the board number from the element's layer.
''' </summary>
Public Class LayerStrategyProvider
    Inherits BaseStrategyProvider

    ''' <summary>
    ''' Lowercased layer name to the NetzLayer entry whose pattern matched it; rebuilt on every
    ''' PublishData call.
    ''' </summary>
    Private m_NetzConfigCache As Dictionary(Of String, NetzLayerConfig)

    Const ConstStringType As String = "System.String"
    Const CategoryVerteiler As String = "VERTEILER"
    Const CategoryRaumdaten As String = "Raumdaten"

    Public Sub New()
        m_NetzConfigCache = New Dictionary(Of String, NetzLayerConfig)
    End Sub

    Public Overrides Sub PublishData(ByVal rooms As IEnumerable(Of ISHGBase), ByVal elements As IEnumerable(Of ISHGBase))
        Dim polylineObjects As New Dictionary(Of String, ISHGPolyLine) 'Raumpolylines (key: raumId)
        Dim raumBlockTypeDesc As New Dictionary(Of String, ISHTypeDescriptor)
        Dim verteilerBlocks As New Dictionary(Of String, ISHGBase)
        ' Keys are the distinct room attributes that hold a board number; the values are never
        ' used.
        Dim vertNrAtts As New Dictionary(Of String, String) 'key: VertNr
        Dim dicRoomStkrosVertValues As New Dictionary(Of String, PropertyValue)
        ' Per distribution-board outlet: the patch-board numbers seen on it, joined with " |
        ' ".
        Dim dicRoomAbgangRangierValues As New Dictionary(Of String, PropertyValue)
        ' Per original board number: the rooms fed through a patch board, joined with " | ".
        Dim dicRoomVertRangierValue As New Dictionary(Of String, PropertyValue)

        'Verteiler-properties die geschrieben werden sollen. --> Initialisierung der Dictionary vertNrAtts
        m_NetzConfigCache = New Dictionary(Of String, NetzLayerConfig)
        For Each netzConfig As NetzLayerConfig In Config.NetzLayer
            If Not vertNrAtts.ContainsKey(netzConfig.RaumBlockVertNrAtt) Then
                vertNrAtts.Add(netzConfig.RaumBlockVertNrAtt, Nothing)
            End If
        Next

        'Dictionary initialisieren
        'VertblockName zu VertNr zu Dictionary zuordnen, um später zu prüfen ob Raum-VERTEILER_NUMMER existiert
        If Config.VerteilerBlockNames IsNot Nothing AndAlso Config.VerteilerBlockNames.Count > 0 Then

            'Dictionary mit alle Verteilerblöcke mit deren Verteilernummer
            For Each Element As ISHGBase In elements

                'In PM die Blöcke die als Verteilerblöcke gekennzeichnet sind
                For Each pmName As String In Config.VerteilerBlockNames
                    ' Like with both sides lowercased gives a case-insensitive wildcard match.
                    ' For a repeated board number the first block wins.
                    If Element.BlockName.ToLower() Like pmName.ToLower() Then
                        Dim vertTNR As String = CType(Element.AttachedObjects, ISHGraphNode)?.ThemeFieldValues("VERTEILER_NUMMER")

                        If verteilerBlocks Is Nothing OrElse vertTNR Is Nothing OrElse verteilerBlocks.ContainsKey(vertTNR) Then
                            Exit For
                        End If

                        verteilerBlocks.Add(vertTNR, Element)
                        Exit For
                    End If
                Next
            Next
        End If

        'Räume Iterieren
        'Infos über Rooms aufbereiten --> pm = false
        For Each room As ISHGBase In rooms
            ' Only the first room per RKVId is kept; later duplicates are checked against the
            ' first room's attributes.
            If room.RKVId <> String.Empty Then

                If Not polylineObjects.ContainsKey(room.RKVId) Then
                    polylineObjects.Add(room.RKVId, room)
                    raumBlockTypeDesc.Add(room.RKVId, CType(room.AttachedObjects, ISHGraphNode).ThemeFieldValues)
                End If

                'Prüfen ob die lokale Verteilernummer existiert
                For Each key As String In vertNrAtts.Keys
                    Dim vertnr As String = raumBlockTypeDesc(room.RKVId)(key)

                    ' A room number with no matching board block is reported on the room
                    ' itself. With no VerteilerBlockNames configured verteilerBlocks stays empty,
                    ' so every non-empty number is reported.
                    If vertnr <> String.Empty AndAlso Not verteilerBlocks.ContainsKey(vertnr) Then
                        Dim myprops As New Dictionary(Of String, PropertyValue)
                        Dim rv_notfound As New PropertyValue("KM_VERTNR_NOTFOUND", vertnr, "Verteiler nicht gefunden", CategoryVerteiler, "", ConstStringType)
                        myprops.Add(rv_notfound.Name, rv_notfound)

                        PMan.PublishInformation("GarlaRen.LROOEDataCollector", SourcePlugIn, room.Name, myprops)
                    End If
                Next
            End If
        Next

        ' Elements whose ZU_RAUM_ID matches no room, or that have no theme fields, are skipped and
        ' publish nothing.
        For Each element As ISHGBase In elements
            'Object initialisieren
            Dim props As New Dictionary(Of String, PropertyValue)

            Dim elemTypeDescr As ISHTypeDescriptor = CType(element.AttachedObjects, ISHGraphNode)?.ThemeFieldValues
            Dim roomId As String = elemTypeDescr?("ZU_RAUM_ID")

            If roomId <> String.Empty AndAlso polylineObjects.ContainsKey(roomId) Then
                Dim RaumObj As ISHGBase = polylineObjects.Item(roomId)
                Dim RaumTFV As ISHTypeDescriptor = raumBlockTypeDesc.Item(roomId)
                Dim vertNr As String = VerteilerNrFromElement(element, elemTypeDescr, RaumObj)

                Dim rvId As New PropertyValue("KM_ROOM_RKVID", RaumTFV("raum_id"), "Rkv-Id", CategoryRaumdaten, "", ConstStringType)
                props.Add(rvId.Name, rvId)

                Dim rvNr As New PropertyValue("KM_ROOM_TSNR", RaumTFV("raum_tuerschild_nummer"), "Raumnummer", CategoryRaumdaten, "", ConstStringType)
                props.Add(rvNr.Name, rvNr)

                Dim rvBez As New PropertyValue("KM_ROOM_BEZ", RaumTFV("raum_bezeichnung"), "Raumbezeichnung", CategoryRaumdaten, "", ConstStringType)
                props.Add(rvBez.Name, rvBez)

                If vertNr <> String.Empty Then

                    'Wir machen nur weiter wenn der Verteiler gefunden wurde
                    If verteilerBlocks.ContainsKey(vertNr) OrElse Config.VerteilerBlockNames Is Nothing OrElse Config.VerteilerBlockNames.Length = 0 Then
                        Dim currentStromkreisNummer As String = If(Config.GetSTKNR(elemTypeDescr), "")

                        'Wenn die Nummer in Klammer steht dann ist es vermutlich der "Switchgroup" und kann verworfen werden.
                        'Wir prüfen ist STKNR ein "SwitchGroup" ist
                        Dim isSwitchGroup As Boolean = currentStromkreisNummer.StartsWith("(")

                        'Bei Elektroelementen ist die Verteilnummer/Stromkreisnummer "verkehrt", muss aber für den Verteilerabgang richtig sein
                        'Hier wird die Richtige Stromkreisnummer gespeichert. Es muss später umgedreht werden.
                        Dim stromkreisVert As String = ""
                        Dim originalVertNR As String = vertNr
                        ' Splits board and patch board, e.g. "UV1(RV2)" gives vertNr "UV1" and
                        ' stromkreisVert "RV2".
                        If vertNr.Contains("(") AndAlso vertNr.Contains(")") Then
                            stromkreisVert = vertNr.Substring(vertNr.IndexOf("(") + 1).Replace(")", "")
                            vertNr = vertNr.Substring(0, vertNr.IndexOf("("))
                        End If

                        'isSwitchGroup: ";950" Element gehört zum Verteiler, gibt aber keinen Sinn zu schalten
                        If isSwitchGroup Then
                            stromkreisVert = ""
                        End If

                        ' Switch groups publish the stripped number, all others the number as
                        ' written, parentheses included.
                        Dim pVal As New PropertyValue("KM_VERTNR", If(isSwitchGroup, vertNr, originalVertNR), CategoryVerteiler, CategoryVerteiler, "", ConstStringType)
                        props.Add(pVal.Name, pVal)

                        'Das ist für einen Join in Excel als Filter, da beim Join mehr als ein Zeichen nicht genommen werden kann.
                        'Das bedeutet Nummer komplett normal, aber ohne eckige Klammer
                        Dim currentNrWithoutKlammer As String = If(currentStromkreisNummer.StartsWith("<"), currentStromkreisNummer, "<" & vertNr & ">" & currentStromkreisNummer)
                        pVal = New PropertyValue("KMRB_VERT_STKR_JOIN", currentNrWithoutKlammer, "Stromkreis/Schaltgruppe", CategoryVerteiler, "", ConstStringType)
                        props.Add(pVal.Name, pVal)

                        'String zusammenbauen für folgendes Ziel: xls import/export? und Verteilerabgang
                        'Property für einen Join in XLS, um Rangier zu bekommen
                        '--> Wenn das Objekt kein Rangier ist, dann wird das auch nicht geschrieben
                        pVal = New PropertyValue("KMRB_VERT_RANGIER_JOIN", stromkreisVert, "Rangierverteiler", CategoryVerteiler, "", ConstStringType)
                        props.Add(pVal.Name, pVal)


                        'Infos kommen aus dem Raum
                        pVal = New PropertyValue("KM_ROOM_ZUS1", RaumTFV("ZUSATZINFORMATION_1"), "ZUSATZINFORMATION_1", CategoryRaumdaten, "", ConstStringType)
                        props.Add(pVal.Name, pVal)

                        pVal = New PropertyValue("KM_ROOM_ZUS2", RaumTFV("ZUSATZINFORMATION_2"), "ZUSATZINFORMATION_2", CategoryRaumdaten, "", ConstStringType)
                        props.Add(pVal.Name, pVal)

                        pVal = New PropertyValue("KM_ROOM_ZUS3", RaumTFV("ZUSATZINFORMATION_3"), "ZUSATZINFORMATION_3", CategoryRaumdaten, "", ConstStringType)
                        props.Add(pVal.Name, pVal)

                        'Nach Verteilerabgang Push
                        Dim verteilerAbgang As String = Nothing
                        ' The template is used only when both template and separator are set;
                        ' otherwise e.g. "UV1" and "3.5a" give "UV13.5".
                        If Config.VerteilerabgangTemplate <> String.Empty AndAlso Config.VerteilerabgangSeparator <> String.Empty Then
                            verteilerAbgang = Config.GetVerteilerabgang(currentStromkreisNummer, vertNr)
                        Else
                            verteilerAbgang = vertNr & GetSTKROhneGruppe(currentStromkreisNummer)
                        End If

                        pVal = New PropertyValue("KMRB_VERT_STKROS_JOIN", verteilerAbgang, "Verteilerabgang", CategoryVerteiler, "", ConstStringType)

                        props.Add(pVal.Name, pVal)

                        ' E.g. "101 (Office)"; this is the text collected per outlet and per
                        ' board.
                        Dim RaumNrBez As String = RaumTFV("raum_tuerschild_nummer").ToString() & " (" & RaumTFV("raum_bezeichnung") & ")"

                        'Dictionary bauen
                        If Not dicRoomStkrosVertValues.ContainsKey(verteilerAbgang) Then
                            pVal = New PropertyValue("KMRB_VERT_STKROS_JOIN_RNRS", "", "Verteilerabgang Räume", CategoryVerteiler, "", ConstStringType)

                            dicRoomStkrosVertValues.Add(verteilerAbgang, pVal)
                            dicRoomStkrosVertValues(verteilerAbgang).Value = RaumNrBez
                        Else
                            pVal = dicRoomStkrosVertValues.Item(verteilerAbgang)
                            If Not Split(dicRoomStkrosVertValues(verteilerAbgang).Value.ToString(), " | ").Contains(RaumNrBez) Then
                                dicRoomStkrosVertValues(verteilerAbgang).Value &= " | " & RaumNrBez
                            End If
                        End If

                        props.Add(pVal.Name, pVal)

                        'Dictionary auf Anforderung für Verteilerabgang Rangierverteiler 
                        'Nur wenn es wirklich ein Rangierverteiler hat.
                        If Not isSwitchGroup Then
                            If Not dicRoomVertRangierValue.ContainsKey(originalVertNR) Then
                                pVal = New PropertyValue("KMRB_VERT_RANGIER_JOIN_RNRS", "", "Rangierverteiler Räume", CategoryVerteiler, "", ConstStringType)

                                dicRoomVertRangierValue.Add(originalVertNR, pVal)
                                dicRoomVertRangierValue(originalVertNR).Value = RaumNrBez
                            Else
                                pVal = dicRoomVertRangierValue.Item(originalVertNR)
                                If Not Split(dicRoomVertRangierValue(originalVertNR).Value.ToString(), " | ").Contains(RaumNrBez) Then
                                    dicRoomVertRangierValue(originalVertNR).Value &= " | " & RaumNrBez
                                End If
                            End If
                        End If

                        ' Without a patch-board part the list stored for this board number is
                        ' cleared.
                        If stromkreisVert = "" AndAlso dicRoomVertRangierValue.ContainsKey(originalVertNR) Then
                            dicRoomVertRangierValue(originalVertNR).Value = ""
                        End If

                        ' If the block above did not run, pVal still holds the outlet property
                        ' already added, so a plain Add would fail on the duplicate name.
                        If Not props.ContainsKey(pVal.Name) Then
                            props.Add(pVal.Name, pVal)
                        End If

                        ' Contains("") is always true, so an empty patch-board number is never
                        ' appended to an existing entry.
                        If Not dicRoomAbgangRangierValues.ContainsKey(verteilerAbgang) Then
                            pVal = New PropertyValue("KMRB_VERT_ABGAGRANGIER_JOIN_RNRS", "", "Verteilerabgang Rangierverteiler", CategoryVerteiler, "", ConstStringType)

                            dicRoomAbgangRangierValues.Add(verteilerAbgang, pVal)
                            dicRoomAbgangRangierValues(verteilerAbgang).Value = stromkreisVert
                        Else
                            pVal = dicRoomAbgangRangierValues.Item(verteilerAbgang)
                            If Not dicRoomAbgangRangierValues(verteilerAbgang).Value.ToString().Contains(stromkreisVert) Then
                                dicRoomAbgangRangierValues(verteilerAbgang).Value &= " | " & stromkreisVert
                            End If
                        End If

                        props.Add(pVal.Name, pVal)

                    End If

                End If

                'Das PropertyObjekt an PublishInformation übergeben
                PMan.PublishInformation("GarlaRen.LROOEDataCollector", SourcePlugIn, element.Name, props)

            End If

        Next

    End Sub

    ''' <summary>
    ''' Shortens a circuit number to its group: with a dot, everything up to the dot plus the
    ''' digits right after it ("3.12a" gives "3.12"). Without a dot, any leading non-digits plus
    ''' the first run of digits ("L12b" gives "L12"). An empty input gives "".
    ''' </summary>
    Private Function GetSTKROhneGruppe(stkr As String) As String
        If stkr.Contains(".") Then
            Dim chars() As Char = stkr.Substring(stkr.IndexOf(".") + 1).ToCharArray()
            Dim gruppenNummer As String = stkr.Substring(0, stkr.IndexOf(".") + 1)

            For i As Integer = 0 To chars.Length - 1
                ' Codes 48 to 57 are the ASCII digits 0 to 9.
                If Asc(chars(i)) <= 47 OrElse Asc(chars(i)) >= 58 Then Exit For

                gruppenNummer &= chars.GetValue(i)
            Next

            Return gruppenNummer
        Else

            Dim foundNumber As Boolean = False
            Dim returnVal As String = ""

            For i As Integer = 0 To stkr.Length - 1
                If Asc(stkr(i)) > 47 AndAlso Asc(stkr(i)) < 58 Then foundNumber = True
                If foundNumber AndAlso (Asc(stkr(i)) <= 47 OrElse Asc(stkr(i)) >= 58) Then Exit For

                returnVal &= stkr(i)
            Next

            Return returnVal
        End If
    End Function

    ''' <summary>
    ''' Finds the board number for an element, either from its circuit attribute or from the
    ''' room attribute chosen by the element's layer.
    ''' </summary>
    Private Function VerteilerNrFromElement(element As ISHGBase, elementTFV As ISHTypeDescriptor, room As ISHGPolyLine) As String
        Dim pmVbn As String = Nothing

        If Config.GetSTKNR(elementTFV) <> String.Empty AndAlso Config.GetSTKNR(elementTFV).Contains("<") Then
            'PMn aus FR-2 muss anders bekommen werden. 
            'Möglichkeit 1: weil ACAD_Die Verteilernummer aus dem Stromkreis ist, anstatt die Verteilernummer aus dem Raum.
            '               Das bedeutet PMn ist anders.
            'Möglichkeit 2: Das was ich aus den Elementen rausziehe ist das selber was vorher reingeschrieben wurde.
            Dim elementvertnr As String = elementTFV(Config.SymbSTKNRAtt)
            Dim indexEndEcki As Integer = elementvertnr.IndexOf(">") - 1
            ' Assumes "<" is the first character and takes the text up to ">", e.g. "<UV1>3.5"
            ' gives "UV1".
            Dim vertnr As String = elementvertnr.Substring(1, indexEndEcki)

            Return vertnr
        End If

        'FR-2 Projekt... Layer rausziehen und mit Attributdefinition vergleichen
        Dim element_acadLayer As String = element.AcadLayer.ToLower()
        Dim netz_findByLayer As String = Nothing

        If m_NetzConfigCache.ContainsKey(element_acadLayer) Then
            netz_findByLayer = m_NetzConfigCache(element_acadLayer).RaumBlockVertNrAtt
        Else
            ' The first NetzLayer entry with a matching layer pattern wins; its result is
            ' cached per layer.
            For Each netz As NetzLayerConfig In Config.NetzLayer
                For Each layer As String In netz.Layers
                    If element_acadLayer Like layer.ToLower() Then
                        netz_findByLayer = netz.RaumBlockVertNrAtt
                        m_NetzConfigCache.Add(element_acadLayer, netz)
                        Exit For
                    End If
                Next

                ' In VB, Nothing equals String.Empty, so this also holds while no layer has
                ' matched.
                If netz_findByLayer <> String.Empty Then Exit For
            Next
        End If


        ' With no matching layer the function returns Nothing, which callers treat the same as
        ' an empty number.
        If netz_findByLayer <> String.Empty Then
            pmVbn = CType(room.AttachedObjects, ISHGraphNode).ThemeFieldValues(netz_findByLayer)
        Else
            pmVbn = Nothing
        End If

        Return pmVbn
    End Function


End Class
