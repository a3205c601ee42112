' Plug-in that, for one configured customer, keeps each moved element's room assignment in sync
' with the rooms drawn in the active graph document. The constructor checks the gate and creates
' and registers the data provider. If the gate fails, m_DataProvider stays Nothing and
' XMLDocChanged does nothing. Each XML document change hooks the graph document's command events,
' publishes data and switches on edit and automatic snap mode. When elements are moved,
' UpdateZuRaumIds finds the containing rooms and rewrites the ZU_RAUM_ID field, and the affected
' rooms are republished together with the moved elements.
Imports System.Windows.Forms
Imports WeifenLuo.WinFormsUI.Docking
Imports ISH.PlugInLib
Imports ISH.XMLStructure
Imports ISH.ISH2DEngine
Imports ISH.ISHCollections
Imports ISH.ISH2DEngine.ISHDocuments
Imports ISH.ISH2DEngine.ISHDocuments.ISHGDocument
Imports ISH.Utilites
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.ISHGeometrics
Imports ISH

<PlugInInfoAttribute("KMToolsService", False, "", True, "xxxxxxxxxxxxxxxxxxxxxxxx")>
Public Class KMToolsService
    Implements IPlugIn


    Sub New()
        ' The gate passes if the stored customer property matches or the user name starts with
        ' that domain and a backslash, since Like treats the trailing * as any text. Only then is
        ' the UseOnlyExistingFields setting forced to True and the provider registered.
        If PropertyService.Get(Of String)("RKVView.Costumer", "") = "TORLATIA" Or Info.UserName.ToUpper Like "TORLATIA\*" Then

            ' The data source is read once, here, from the project active at construction, and
            ' RegisterProvider hands it to the provider.
            m_datasource = ISH.XMLStructure.XMLProject.ActiveProject.DefaultDataSource
            PropertyService.Set(Of Boolean)("RKVView.Core.UseOnlyExistingFields", True)
            RegisterProvider()
        End If

    End Sub

    Public Sub CollectedDataChanged(ByVal sender As Object) Implements ISH.PlugInLib.IPlugIn.CollectedDataChanged

    End Sub

    Private m_datasource As ISHDataSource
    Private m_DataProvider As KMPlanTools.KMToolsDataProvider
    Public Property ContainerForm As Form Implements PlugInLib.IPlugIn.ContainerForm

    Public Property ContainerFormMenu As MenuStrip Implements PlugInLib.IPlugIn.ContainerFormMenu
    Public Property DockingForm As IDockContent Implements PlugInLib.IPlugIn.DockingForm

    Public Sub GraphDocChanged(ByVal GraphDoc As ISHDocuments.ISHGDocument) Implements PlugInLib.IPlugIn.GraphDocChanged

    End Sub

    Public Sub InitializeContainerForm() Implements PlugInLib.IPlugIn.InitializeContainerForm

    End Sub

    Public Function InitializePlugIn(ByVal GraphDoc As ISHDocuments.ISHGDocument, ByVal CurrXMLDoc As XMLDocument.XMLDoc) As Boolean Implements PlugInLib.IPlugIn.InitializePlugIn

    End Function

    Public Event PlugInClosed(ByVal sender As Object) Implements PlugInLib.IPlugIn.PlugInClosed

    Public Event PlugInError(ByVal sender As Object) Implements PlugInLib.IPlugIn.PlugInError
    Public Property PlugInManager As PlugInManager Implements PlugInLib.IPlugIn.PlugInManager

    Public Sub PublishInformation(ByVal Receiver As String, ByVal Sender As String, ByVal Key As String, ByVal Data As Object) Implements PlugInLib.IPlugIn.PublishInformation

    End Sub

    Public Function QueryInformation(ByVal Key As String, ByVal Queried As String, ByVal sender As String) As Object Implements PlugInLib.IPlugIn.QueryInformation
        Throw New NotImplementedException()
    End Function

    Public Sub SelectedGraphElementsChanged(ByVal Elements As ISHCollections.ISHHashArrayList) Implements PlugInLib.IPlugIn.SelectedGraphElementsChanged

    End Sub

    Public Function ShutDownPlugIn() As Boolean Implements PlugInLib.IPlugIn.ShutDownPlugIn
        Return True
    End Function

    Public Sub UpgradeElementProperties(ByVal BaseElement As ISHGBase, ByVal Values As XMLStructure.ISHTypeDescriptor) Implements PlugInLib.IPlugIn.UpgradeElementProperties

    End Sub

    Public Sub UpgradeTypeDescriptorBeforSelect(ByVal SelectedObject As XMLStructure.ISHTypeDescriptor) Implements PlugInLib.IPlugIn.UpgradeTypeDescriptorBeforSelect

    End Sub

    Public Sub XMLDocChanged(ByVal CurrXMLDoc As XMLDocument.XMLDoc) Implements PlugInLib.IPlugIn.XMLDocChanged
        ' m_DataProvider is set only by the constructor gate, so this check turns every later
        ' callback into a no-op for other customers.
        If Not m_DataProvider Is Nothing Then
            ' set eventhandler to the graphdoc
            SetCommandEventHandler()
            ' publish the rooms and ducts
            m_DataProvider.PublishData(CurrXMLDoc)

            ' The null-conditional covers both a missing current document and a missing graph
            ' document before the modes are set.
            If XMLDocument.XMLDoc.CurrentXMLDoc?.GraphDoc IsNot Nothing Then
                ' activate editmode
                XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.GraphEditmode = True
                ' set snapmode to automatic
                XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.SnapMode = ISHGDocument.SnapModeEnum.Automatic
            End If

        End If
    End Sub

    Private Sub RegisterProvider()
        Dim currPluginManager As PlugInManager
        currPluginManager = ISH.PlugInLib.PlugInManager.Instance
        m_DataProvider = New KMPlanTools.KMToolsDataProvider(currPluginManager, m_datasource)
        ' The entry is keyed by the provider's name, so a provider registered earlier under the
        ' same name is replaced by this instance.
        If currPluginManager.ElementsDataProviders.ContainsKey(m_DataProvider.Name) Then
            currPluginManager.ElementsDataProviders.Item(m_DataProvider.Name) = m_DataProvider
        Else
            currPluginManager.ElementsDataProviders.Add(m_DataProvider.Name, m_DataProvider)

        End If
    End Sub

    Private Sub SetCommandEventHandler()
        Try
            ' set eventhandler to the graphdoc
            If XMLDocument.XMLDoc.CurrentXMLDoc IsNot Nothing AndAlso XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc IsNot Nothing Then
                ' The handler is registered under the key "KMTools", and this runs again on every
                ' XML document change.
                XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc.AddEventHandler("KMTools", New ISHGDocument.CommandCommitAbort(AddressOf On2DEngineCommandExecute))
            End If
        Catch ex As Exception
            ' A failure here only shows a message, and XMLDocChanged still goes on to publish
            ' data.
            MsgBox("Interner Fehler beim Setzten des Befehlsverwalters!", MsgBoxStyle.Critical)
        End Try

    End Sub

    Private Sub On2DEngineCommandExecute(ByVal sender As Object, ByVal e As CommandCommitAbortEventArgs)
        Try
            ' Only plain moves and grip-point moves are handled, and every other command is
            ' ignored.
            If e.CommandText = ISHGDocument.DrawCommands.GripPointMove OrElse
                    e.CommandText = ISHGDocument.DrawCommands.Move Then
                Dim commandList As New ArrayList
                ' CommandObj may be a list or a single element. Any other value leaves the list
                ' empty, UpdateZuRaumIds then returns an empty array, and PublishData is called
                ' with two empty arrays.
                If TypeOf (e.CommandObj) Is ArrayList Then
                    commandList = e.CommandObj
                ElseIf TypeOf (e.CommandObj) Is ISHGBase Then
                    commandList.Add(e.CommandObj)
                End If
                Dim changedElements As ISHGBase() = UpdateZuRaumIds(commandList)
                ' Nothing comes back only when UpdateZuRaumIds caught an exception, so publishing
                ' is skipped in that case.
                If changedElements IsNot Nothing Then
                    m_DataProvider.CurrentProvider.PublishData(changedElements, commandList.ToArray(GetType(ISHGBase)))


                End If
            End If
        Catch ex As Exception
            LogHandler.ShowError(GetType(KMToolsService), "Fehler bei der Abhandlung einer Elementverschiebung." & vbNewLine & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The property is looked up by this upper-case name, but the Values collection is indexed by
    ''' its lower-case form.
    ''' </summary>
    Private Const ZU_RAUMID_ATT As String = "ZU_RAUM_ID"

    ''' <summary>
    ''' Returns the rooms containing any moved element, not the elements themselves, and updates
    ''' each element's room field along the way.
    ''' </summary>
    Private Function UpdateZuRaumIds(elements As ArrayList) As ISHGBase()
        Try
            Dim changedElems As New List(Of ISHGBase)
            Dim graphDoc As ISHGDocument = XMLDocument.XMLDoc.CurrentXMLDoc.GraphDoc

            ' A room is any graph object with GewerkID 49 and a non-empty RKVId. The query is
            ' deferred, so it rescans GraphObjects for every element checked below.
            Dim rooms As IEnumerable(Of ISHGBase) = (From room In graphDoc.GraphObjects
                                                     Select CType(room, ISHGBase)) _
                                                     .Where(Function(room) room.GewerkID = 49 And room.RKVId <> String.Empty)

            For Each ishElem As ISHGBase In elements

                ' Elements without an attached node or theme collection are skipped entirely, and
                ' they add no rooms.
                Dim graphNode As ISHGraphNode = ishElem.AttachedObjects
                If graphNode IsNot Nothing AndAlso Not graphNode.ThemeFieldValColl Is Nothing Then

                    ' The graph document transforms the element into one drawing point, and that
                    ' point decides room membership.
                    Dim insidePoint As ISHPoint = ISHPoint.FromPointF(graphDoc.TransformPoint(ishElem))

                    ' If the point lies in overlapping rooms A and B, both go into changedElems,
                    ' but only the RKVId of A (first in GraphObjects order) is written. A room
                    ' shared by several moved elements is added once per element.
                    Dim containingRooms As ISHGBase() = rooms.Where(Function(room) room.PointInObject(insidePoint)).ToArray()
                    If containingRooms IsNot Nothing AndAlso containingRooms.Count > 0 Then
                        changedElems.AddRange(containingRooms)
                    End If

                    ' Rooms are collected even for elements that lack the field, and only elements
                    ' already carrying ZU_RAUM_ID are written.
                    If graphNode.ThemeFieldValColl.AllKeys.Contains(ZU_RAUMID_ATT) Then
                        Dim typeDescriptor As ISHTypeDescriptor = graphNode.ThemeFieldValues
                        Dim prop As System.ComponentModel.PropertyDescriptor
                        If Not typeDescriptor Is Nothing Then
                            If containingRooms IsNot Nothing AndAlso containingRooms.Count > 0 Then
                                ' Writing only on a change avoids redundant updates. The property
                                ' descriptor and the Values entry are set together so they stay
                                ' equal.
                                If typeDescriptor.Values(ZU_RAUMID_ATT.ToLower()) <> containingRooms(0).RKVId Then
                                    prop = typeDescriptor.GetProperty(ZU_RAUMID_ATT)
                                    prop.SetValue(typeDescriptor, containingRooms(0).RKVId)
                                    typeDescriptor.Values(ZU_RAUMID_ATT.ToLower()) = containingRooms(0).RKVId
                                End If
                            Else
                                prop = typeDescriptor.GetProperty(ZU_RAUMID_ATT)
                                prop.SetValue(typeDescriptor, "")
                                typeDescriptor.Values(ZU_RAUMID_ATT.ToLower()) = ""
                            End If
                        End If
                    End If
                End If

            Next

            Return changedElems.ToArray()
        Catch ex As Exception
            LogHandler.ShowError(GetType(KMToolsMain), "Fehler beim setzen der ZU_RAUMID." & vbNewLine & ex.Message, ex)
        End Try
        ' Reached only after a caught exception, and it tells the caller not to publish.
        Return Nothing
    End Function
End Class
