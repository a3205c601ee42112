' Assigns and maintains two-digit sequence numbers at the end of the STKNR strings of drawing
' elements, either single ("…07") or as a range ("…07-09"). GetNumberableElements uses the layer
' configuration and the STKNR prefix to gather the elements that share one numbering with a
' starting element. It wraps each as a NumberableElement with its room and RV block.
' UpdateNumberableElement then shifts the in-memory numbers of the others to open or close gaps,
' and WriteNumberableList writes the changed texts back to the element attributes. The string
' helpers below define the suffix format used by all of these steps.
Imports System.Windows
Imports ISH.XMLStructure
Imports ISH.XMLStructure.Constants
Imports ISH.XMLStructure.XMLDocument
Imports ISH.XMLStructure.XMLDocument.XMLDoc
Imports ISH.ISH2DEngine
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.ISH2DEngine.ISHDocuments
Imports ISH.ISH2DEngine.ISHDrawing
Imports ISH.ISH2DEngine.ISHTools
Imports ISH.ISH2DEngine.ISHMath
Imports KMPlanTools.BLL.PlugIns

Public Class NumElementsStrategy01
    Implements INumElementsStrategy

    ''' <summary>
    ''' Width of one number; a range suffix "NN-NN" therefore takes NumPlaceCnt * 2 + 1 = 5
    ''' characters.
    ''' </summary>
    Private Const NumPlaceCnt As Integer = 2
    Private Const DirUp As Integer = 1
    Private Const DirDown As Integer = -1

    ''' <summary>
    ''' Must be set before any method that reads layers, attribute names or STKNR values is called.
    ''' </summary>
    Public Property Config As PropertyPublishConfig Implements INumElementsStrategy.Config


    Public ReadOnly Property Name As String Implements INumElementsStrategy.Name
        Get
            Return "Standardnummerierung"
        End Get
    End Property

    ''' <summary>
    ''' Case-insensitive Like match of the element's layer against every configured layer pattern,
    ''' so wildcards in the patterns apply. The first matching config in Config.NetzLayer order
    ''' wins, and Nothing means the element takes part in no numbering.
    ''' </summary>
    Public Function GetNetzLayerConfig(element As ISHGBase) As NetzLayerConfig Implements INumElementsStrategy.GetNetzLayerConfig
        Dim elemLayer As String = element.AcadLayer.ToLower
        For Each netzLayerConfig In Config.NetzLayer
            For Each layer In netzLayerConfig.Layers
                If elemLayer Like layer.ToLower Then
                    Return netzLayerConfig
                End If
            Next
        Next
        Return Nothing
    End Function

    Public Function IsElementNumberable(element As ISHGBase) As Boolean Implements INumElementsStrategy.IsElementNumberable
        Return GetNetzLayerConfig(element) IsNot Nothing
    End Function


    ''' <summary>
    ''' The starting element must itself be numberable, because its config's Netz is compared
    ''' against every candidate. The starting element is part of the result when it passes its own
    ''' filters.
    ''' </summary>
    Public Function GetNumberableElements(element As ISHGBase) As List(Of NumberableElement) Implements INumElementsStrategy.GetNumberableElements
        Dim tfv As ISHTypeDescriptor = DirectCast(element.AttachedObjects, ISHGraphNode).ThemeFieldValues
        Dim stkNr As String = Config.GetSTKNR(tfv)

        Dim netzLayerCfg As NetzLayerConfig = Me.GetNetzLayerConfig(element)

        Dim doc As ISHGDocument = element.Document
        Dim list As New List(Of NumberableElement)
        ' Built once per call so the room lookup inside the loop is a dictionary hit instead of a
        ' document scan.
        Dim roomDic = GetRooms(doc)
        '... alle Elemente im Dokument durchlaufen
        For Each elem As ISHGBase In doc.GraphObjects
            '... es werden nur Elemente des selben Gewerks wie das Ausgangselement verarbeitet
            If elem.GewerkID = element.GewerkID Then
                Dim elemConfig As NetzLayerConfig = Me.GetNetzLayerConfig(elem)
                '... es sind Standardlayer für das selbe Netz wie das Ausgangselement zu verarbeiten
                If elemConfig IsNot Nothing AndAlso elemConfig.Netz = netzLayerCfg.Netz Then
                    Dim elemSTKNR As String = Config.GetSTKNR(DirectCast(elem.AttachedObjects, ISHGraphNode).ThemeFieldValues)

                    '... es sind nur Elemete zu verarbeiten die die selbe Standardnummer haben wie das Ausgangselement
                    If IsSameSTK(stkNr, elemSTKNR) Then
                        Dim linkedRoomId As String = DirectCast(elem.AttachedObjects, ISHGraphNode).ThemeFieldValColl("ZU_RAUM_ID")
                        Dim room As ISHGBase = Nothing
                        ' An element with no room ID, or one not found among the rooms, is still
                        ' listed, just without a room, so its TSNR stays unset.
                        If linkedRoomId <> String.Empty AndAlso (roomDic.ContainsKey(linkedRoomId)) Then
                            room = roomDic(linkedRoomId)
                        End If
                        list.Add(Me.CreateNumberableElement(elem, room, elemSTKNR))
                    End If
                End If
            End If
        Next

        Return list
    End Function

    Public Function GetRvElement(element As ISHGBase) As ISHGBase Implements INumElementsStrategy.GetRvElement
        Dim elementTypeDescriptor As ISHTypeDescriptor = DirectCast(element.AttachedObjects, ISHGraphNode).ThemeFieldValues
        Return GetRvElement(element, elementTypeDescriptor)
    End Function

    ''' <summary>
    ''' The RV block is found through the element's room. The room attribute named by
    ''' RaumBlockVertNrAtt holds a value like "AB(3)". The first document element is returned whose
    ''' block name matches a Config.RvBlockNamesArr pattern, whose layer matches a layer of the
    ''' element's own Netz config, and whose STKNR attribute starts with "AB" and ends with "(3)".
    ''' </summary>
    Public Function GetRvElement(element As ISHGBase, tfv As ISHTypeDescriptor) As ISHGBase Implements INumElementsStrategy.GetRvElement
        Dim stkNr = Me.Config.GetSTKNR(tfv)

        Dim elemLayerCfg = Me.GetNetzLayerConfig(element)

        If elemLayerCfg IsNot Nothing Then
            Dim doc As ISHGDocument = element.Document
            Dim roomDic = GetRooms(doc)
            Dim linkedRoomId As String = DirectCast(element.AttachedObjects, ISHGraphNode).ThemeFieldValColl("ZU_RAUM_ID")
            ' An element without a matching room yields Nothing, since the room is the only source
            ' of the search key.
            Dim room As ISHGBase = If(roomDic.ContainsKey(linkedRoomId), roomDic(linkedRoomId), Nothing)
            If room IsNot Nothing Then
                Dim blockVertNr As String = CStr(DirectCast(room.AttachedObjects, ISHGraphNode).ThemeFieldValues(elemLayerCfg.RaumBlockVertNrAtt))
                If blockVertNr <> String.Empty AndAlso blockVertNr.Contains("(") Then
                    ' For "AB(3)": IndexOf("(") is 2, so stkVzStart is 3 and stkVzEnd is 4, giving
                    ' stkVz "3" and stkBez "AB". Empty parentheses "AB()" give stkVzEnd =
                    ' stkVzStart and are skipped.
                    Dim stkVzStart As Integer = blockVertNr.IndexOf("(") + 1
                    Dim stkVzEnd As Integer = blockVertNr.IndexOf(")", stkVzStart)
                    If stkVzEnd > stkVzStart Then
                        Dim stkVz As String = blockVertNr.Substring(stkVzStart, stkVzEnd - stkVzStart)
                        Dim stkBez As String = blockVertNr.Substring(0, stkVzStart - 1)
                        For Each elem As ISHGBase In doc.GraphObjects
                            For Each blockName In Me.Config.RvBlockNamesArr
                                If elem.BlockName <> String.Empty AndAlso elem.BlockName.ToLower Like blockName.ToLower Then
                                    For Each elemLayer In elemLayerCfg.Layers
                                        If elem.AcadLayer.ToLower Like elemLayer.ToLower Then
                                            Dim elemTypeDescriptor As ISHTypeDescriptor = DirectCast(elem.AttachedObjects, ISHGraphNode).ThemeFieldValues
                                            For Each stkNrAtt In Me.Config.SymbSTKNRAtts
                                                Dim blockSTKNR As String = CStr(elemTypeDescriptor(stkNrAtt))
                                                If blockSTKNR <> String.Empty AndAlso blockSTKNR.EndsWith(String.Format("({0})", stkVz)) AndAlso blockSTKNR.StartsWith(stkBez) Then
                                                    Return elem
                                                End If
                                            Next
                                        End If
                                    Next
                                End If
                            Next
                        Next
                    End If
                End If
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Rooms are elements of Gewerk 49 keyed by RKVId. Elements with an empty RKVId are skipped,
    ''' and on duplicate IDs the first element in document order is kept.
    ''' </summary>
    Private Function GetRooms(doc As ISHGDocument) As Dictionary(Of String, ISHGBase)
        Dim roomDic As New Dictionary(Of String, ISHGBase)
        For Each elem As ISHGBase In doc.GraphObjects
            If elem.GewerkID = 49 AndAlso elem.RKVId <> String.Empty AndAlso Not roomDic.ContainsKey(elem.RKVId) Then
                roomDic.Add(elem.RKVId, elem)
            End If
        Next
        Return roomDic
    End Function

    ''' <summary>
    ''' Number, count and text all come from the STKNR string via the helpers below, so an STKNR
    ''' without a readable suffix gives an element with NumberInt Nothing.
    ''' </summary>
    Private Function CreateNumberableElement(base As ISHGBase, room As ISHGBase, stkNr As String) As NumberableElement
        Dim element As New NumberableElement With {.Element = base,
                                                   .StkNr = stkNr}
        element.NumberStr = Me.GetNumberStr(element.StkNr)
        element.NumberInt = Me.GetNumberInt(element.StkNr)
        element.Count = Me.GetRangeCount(stkNr)
        If room IsNot Nothing AndAlso room.AttachedObjects IsNot Nothing Then
            Dim graphnode As ISHGraphNode = DirectCast(room.AttachedObjects, ISHGraphNode)
            element.TSNR = graphnode.ThemeFieldValColl("RAUM_TUERSCHILD_NUMMER")
        End If
        If Me.Config?.NumElementsRvConnectionAttributeName <> String.Empty AndAlso base.AttachedObjects IsNot Nothing Then
            Dim graphnode As ISHGraphNode = DirectCast(base.AttachedObjects, ISHGraphNode)
            element.ConnectedToRV = graphnode.ThemeFieldValColl(Me.Config.NumElementsRvConnectionAttributeName)
        End If
        ' Looks up the RV block once per element, which means one document scan per numberable
        ' element.
        element.RvElement = Me.GetRvElement(base)
        If element.RvElement IsNot Nothing AndAlso element.RvElement.AttachedObjects IsNot Nothing Then
            Dim tfv As ISHTypeDescriptor = DirectCast(element.RvElement.AttachedObjects, ISHGraphNode).ThemeFieldValues
            element.RvElementName = Me.Config.GetSTKNR(tfv)
        End If
        Return element
    End Function

    ''' <summary>
    ''' A new number needs both newNumber and newCount. For an unnumbered element, every element
    ''' numbered at or above newNumber moves up by newCount to make room. For an element that moves,
    ''' its old slots are closed first and then a gap of newCount is opened at the (possibly
    ''' adjusted) target.
    ''' </summary>
    Public Sub UpdateNumberableElement(numElement As NumberableElement, list As List(Of NumberableElement), newNumber As Integer?, newCount As Integer?) Implements INumElementsStrategy.UpdateNumberableElement
        If newNumber.HasValue AndAlso newCount.HasValue Then
            'Neue Nummerierung wurde von außen vorgegeben

            If numElement.NumberInt Is Nothing Then
                Me.UpdateElementNumber(newCount.Value, Me.GetUpperLowerElements(list, newNumber.Value, NumElementsStrategy01.DirUp))
            End If

            ' Comparisons with a Nothing NumberInt are not True, so an element that was just
            ' numbered above skips this block.
            If numElement.NumberInt < newNumber OrElse numElement.NumberInt > newNumber Then
                '... das Element bekommt ein neue Nummer, welche von außen vorgegeben wurde, überprüfung auf Zahlenraum
                Dim realNewNumber = Me.GetNewNumberIfCurrentIsUsed(numElement, list, newNumber)
                If realNewNumber IsNot Nothing Then
                    newNumber = realNewNumber
                End If
                ' Example: the element is at 3, the next element is the range 4-6, and the target
                ' is 4. The target becomes 6, closing the gap turns the range into 3-5, and
                ' opening the gap at 6 leaves the element alone at 6.
                Dim upperElements As List(Of NumberableElement) = Me.GetUpperLowerElements(list, CInt(numElement.NumberInt), NumElementsStrategy01.DirUp)
                upperElements.Remove(numElement)
                Me.UpdateElementNumber(-CInt(If(numElement.Count, 1)), upperElements)
                upperElements = Me.GetUpperLowerElements(list, CInt(newNumber), NumElementsStrategy01.DirUp)
                upperElements.Remove(numElement)
                Me.UpdateElementNumber(newCount.Value, upperElements)
            End If

            ' Without this, the count comparison below would be made against Nothing and never
            ' run.
            If numElement.Count Is Nothing AndAlso newCount > 1 Then
                numElement.Count = 1 'update starten
            End If

            'Countänderung ausführen
            ' Only where the element keeps its number: a new or moved number has already opened a
            ' gap of newCount slots.
            If numElement.NumberInt = newNumber AndAlso numElement.Count <> newCount Then
                Dim countElements As List(Of NumberableElement) = Me.GetUpperLowerElements(list, CInt(numElement.NumberInt), NumElementsStrategy01.DirUp)
                countElements.Remove(numElement)
                Me.UpdateElementNumber(CInt(newCount - numElement.Count), countElements)
            End If

            'Eigenschaften setzen
            numElement.NumberInt = newNumber
            numElement.Count = newCount
            ' Runs after NumberInt and Count are set, because the text is rebuilt from these
            ' values on the old STKNR prefix.
            numElement.StkNr = StkrTextFromElement(numElement)
            numElement.NumberStr = GetNumberStr(numElement.StkNr)
        Else
            '... das Element wird als nicht nummerierbar gekennzeichnet
            numElement.NumberInt = Nothing
            numElement.Count = Nothing

            ' Other elements keep their numbers, so the slots this element held remain a gap.
            numElement.StkNr = String.Empty
            numElement.NumberStr = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Returns numbered elements in ascending order, at or above idx for a positive direction or at
    ''' or below it for a negative one. The element at idx itself is included, which is why callers
    ''' remove the element being changed.
    ''' </summary>
    Private Function GetUpperLowerElements(list As List(Of NumberableElement), idx As Integer, direction As Integer) As List(Of NumberableElement)
        Dim rList As New List(Of NumberableElement)
        Dim sortedList As List(Of NumberableElement) = (From elem In list Where elem.NumberInt IsNot Nothing Select elem Order By elem.NumberInt).ToList
        For Each elem In sortedList
            If elem.NumberInt IsNot Nothing Then
                If direction > 0 Then
                    If elem.NumberInt >= idx Then
                        rList.Add(elem)
                        Continue For
                    End If
                End If
                If direction < 0 Then
                    If elem.NumberInt <= idx Then
                        rList.Add(elem)
                    End If
                End If
            End If
        Next

        Return rList
    End Function

    ''' <summary>
    ''' Looks at the nearest neighbour in the direction of the move. When moving up past a range,
    ''' the target is pushed to newNumber + range count - 1. When moving down, the target becomes
    ''' that range's start. If the neighbour is not a range, Nothing keeps the requested number.
    ''' </summary>
    Private Function GetNewNumberIfCurrentIsUsed(numElement As NumberableElement, list As List(Of NumberableElement), newNumber As Integer?) As Integer?
        Dim searchDirection As Integer = If(newNumber > numElement.NumberInt, NumElementsStrategy01.DirUp, NumElementsStrategy01.DirDown)
        Dim elemList As List(Of NumberableElement) = Me.GetUpperLowerElements(list, CInt(numElement.NumberInt), searchDirection)
        elemList.Remove(numElement)
        If elemList.Count > 0 Then
            Dim elem As NumberableElement = elemList(If(searchDirection = NumElementsStrategy01.DirUp, 0, elemList.Count - 1))
            If elem.IsRange Then
                If searchDirection = NumElementsStrategy01.DirUp Then
                    Return newNumber + elem.Count - 1
                Else
                    Return elem.NumberInt
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Shifts each element by count, which may be negative, and regenerates its STKNR and NumberStr
    ''' so the three stay consistent.
    ''' </summary>
    Private Sub UpdateElementNumber(count As Integer, list As List(Of NumberableElement))
        For Each elem In list
            elem.NumberInt += count
            elem.StkNr = StkrTextFromElement(elem)
            elem.NumberStr = GetNumberStr(elem.StkNr)
        Next
    End Sub

    ''' <summary>
    ''' Example: StkNr "AB07", NumberInt 9 and Count 3 give "AB" &amp; "09" &amp; "-" &amp; "11" =
    ''' "AB09-11". With Count 1 or Nothing, only "AB09" is produced.
    ''' </summary>
    Private Function StkrTextFromElement(elem As NumberableElement) As String
        Dim stknr As String = GetStkNrWithoutNumberStr(elem.StkNr)
        If elem.Count > 1 Then
            Return stknr & Right("00" & elem.NumberInt.ToString, NumPlaceCnt) & "-" & Right("00" & (elem.NumberInt + elem.Count - 1).ToString, NumPlaceCnt)
        Else
            Return stknr & Right("00" & elem.NumberInt.ToString, NumPlaceCnt)
        End If

    End Function

    ''' <summary>
    ''' "AB07" gives "07" and "AB07-09" gives "07-09". Strings of two characters or fewer give an
    ''' empty string.
    ''' </summary>
    Public Function GetNumberStr(stknr As String) As String Implements INumElementsStrategy.GetNumberStr
        If stknr <> String.Empty AndAlso stknr.Length > NumPlaceCnt Then
            If Me.IsRange(stknr) Then
                Return Right(stknr, NumPlaceCnt * 2 + 1)
            Else
                Return Right(stknr, NumPlaceCnt)
            End If
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Removes the five-character range suffix or the two-character number. Strings shorter than
    ''' five characters yield an empty prefix.
    ''' </summary>
    Public Function GetStkNrWithoutNumberStr(stknr As String) As String
        If stknr <> String.Empty AndAlso stknr.Length >= NumPlaceCnt * 2 + 1 Then
            Return stknr.Substring(0, stknr.Length - If(Me.IsRange(stknr), NumPlaceCnt * 2 + 1, NumPlaceCnt))
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' For a range, only the first number is parsed, so "AB07-09" gives 7. A suffix that is not
    ''' numeric gives Nothing.
    ''' </summary>
    Public Function GetNumberInt(stknr As String) As Integer? Implements INumElementsStrategy.GetNumberInt
        Dim numberStr As String = Me.GetNumberStr(stknr)
        If numberStr <> String.Empty Then
            Dim number As Integer = 0
            If Me.IsRange(stknr) Then
                numberStr = Left(numberStr, NumPlaceCnt)
            End If
            If Integer.TryParse(numberStr, number) Then
                Return number
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The string must be longer than five characters, and a '-' must sit after the first character
    ''' of the last five. "AB07-09" is a range, while the bare "07-09" is not.
    ''' </summary>
    Public Function IsRange(stknr As String) As Boolean Implements INumElementsStrategy.IsRange
        Return stknr <> String.Empty AndAlso stknr.Length > NumPlaceCnt * 2 + 1 AndAlso Right(stknr, NumPlaceCnt * 2 + 1).IndexOf("-") > 0
    End Function

    ''' <summary>
    ''' "AB07-09" gives 9 - 7 + 1 = 3. Equal or reversed ends, or a suffix without '-', give
    ''' Nothing.
    ''' </summary>
    Public Function GetRangeCount(stknr As String) As Integer? Implements INumElementsStrategy.GetRangeCount
        If stknr <> String.Empty AndAlso stknr.Length > NumPlaceCnt * 2 + 1 Then
            Dim num1 As Integer, num2 As Integer
            Dim parts As String() = Right(stknr, NumPlaceCnt * 2 + 1).Split(CChar("-"))
            If parts.Length > 1 AndAlso Integer.TryParse(parts(0), num1) AndAlso Integer.TryParse(parts(1), num2) AndAlso num2 > num1 Then
                Return num2 - num1 + 1
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Compares the prefixes without their numbers and blanks the fourth '/'-separated field first.
    ''' So "A/B/C/D/E01" and "A/B/C/X/E02" match via "A/B/C//E". An empty STKNR never matches.
    ''' </summary>
    Public Function IsSameSTK(stknr1 As String, stknr2 As String) As Boolean Implements INumElementsStrategy.IsSameSTK
        If stknr1 <> String.Empty AndAlso stknr2 <> String.Empty Then
            Dim stknr1NoNumStr As String = Me.GetStkNrWithoutNumberStr(stknr1)
            Dim stknr2NoNumStr As String = Me.GetStkNrWithoutNumberStr(stknr2)
            Dim splittedStkNr As String() = stknr1NoNumStr.Split("/"c)
            If splittedStkNr.Length >= 4 Then
                splittedStkNr(3) = String.Empty
                stknr1NoNumStr = Join(splittedStkNr, "/")
            End If

            Dim splittedStkNr2 As String() = stknr2NoNumStr.Split("/"c)
            If splittedStkNr2.Length >= 4 Then
                splittedStkNr2(3) = String.Empty
                stknr2NoNumStr = Join(splittedStkNr2, "/")
            End If

            Return stknr1NoNumStr = stknr2NoNumStr
        End If
        Return False
    End Function

    ''' <summary>
    ''' Uses the last slot a range occupies, so NumberInt 7 with Count 3 counts as 9. Unnumbered
    ''' elements are ignored, and an empty list gives 0.
    ''' </summary>
    Public Function GetMaxNumber(list As List(Of NumberableElement)) As Integer? Implements INumElementsStrategy.GetMaxNumber
        Dim max As Integer = Integer.MinValue
        For Each elem In list
            Dim offset As Integer? = If(elem.Count > 1, elem.Count - 1, 0)
            If elem.NumberInt + offset > max Then
                max = CInt(elem.NumberInt + offset)
            End If
        Next
        Return If(max = Integer.MinValue, 0, max)
    End Function

    Public Sub WriteNumberableList(list As List(Of NumberableElement)) Implements INumElementsStrategy.WriteNumberableList
        Try
            ' Change notifications are suppressed while the attributes are written, and turned on
            ' again after success or failure.
            XMLDoc.CurrentXMLDoc.GraphDoc.DropNotifySubscribers = True
            For Each numElement In list
                ' Unnumbered elements are skipped, so their attributes keep whatever STKNR they
                ' had.
                If numElement.NumberInt IsNot Nothing Then
                    Dim td As ISHTypeDescriptor = DirectCast(numElement.Element.AttachedObjects, ISHGraphNode).ThemeFieldValues
                    ' The attribute is written only when the text differs, and always into the
                    ' first configured STKNR attribute.
                    If Me.Config.GetSTKNR(td) <> numElement.StkNr Then
                        td(Me.Config.SymbSTKNRAtts(0)) = numElement.StkNr
                    End If


                    ' The connection value is written only when an attribute name is configured,
                    ' so ConnectToRV and DisconnectFromRV changes persist only then.
                    If Me.Config.NumElementsRvConnectionAttributeName <> String.Empty AndAlso
                       td(Me.Config.NumElementsRvConnectionAttributeName) <> numElement.ConnectedToRV Then
                        td(Me.Config.NumElementsRvConnectionAttributeName) = numElement.ConnectedToRV
                    End If

                End If
            Next
            XMLDoc.CurrentXMLDoc.GraphDoc.DropNotifySubscribers = False
        Catch ex As System.Exception
            XMLDoc.CurrentXMLDoc.GraphDoc.DropNotifySubscribers = False
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Stores the part after the last '/' of the RV block's first non-empty STKNR attribute, so
    ''' "A/B/RV1" gives "RV1" and a value without '/' is taken whole. Only the in-memory element
    ''' changes until WriteNumberableList runs.
    ''' </summary>
    Public Sub ConnectToRV(element As NumberableElement) Implements INumElementsStrategy.ConnectToRV
        Dim rvBlock As ISHGBase = Me.GetRvElement(element.Element)

        If rvBlock IsNot Nothing Then
            Dim td As ISHTypeDescriptor = DirectCast(rvBlock.AttachedObjects, ISHGraphNode).ThemeFieldValues

            For Each attr In Me.Config.SymbSTKNRAtts

                Dim attValue As String = CStr(td(attr))
                If attValue <> String.Empty Then
                    element.ConnectedToRV = attValue.Substring(attValue.LastIndexOf("/") + 1)
                    Exit For
                End If
            Next
        Else
            Throw New InvalidOperationException("Rangierverteiler kann nicht gefunden werden.")
        End If

    End Sub

    ''' <summary>
    ''' Like ConnectToRV, this changes only the in-memory element, and WriteNumberableList writes
    ''' it.
    ''' </summary>
    Public Sub DisconnectFromRV(element As NumberableElement) Implements INumElementsStrategy.DisconnectFromRV
        element.ConnectedToRV = String.Empty
    End Sub
End Class
