' The tests share the host's singletons, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Builds plans in memory, as the host would hold them.
''' </summary>
Module Plan
    ''' <summary>
    ''' A new current document; with ownDir its plan file would stand in a new folder of its own.
    ''' </summary>
    Function NewDoc(Optional ownDir As Boolean = False) As XMLDoc
        Dim dir = If(ownDir, Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName, Path.GetTempPath())
        Dim doc As New XMLDoc(Path.Combine(dir, "plan.xml"), New ISHGDocument())
        XMLDoc.CurrentXMLDoc = doc
        Return doc
    End Function

    ''' <summary>
    ''' Adds an element; fields are name, value pairs of theme fields.
    ''' </summary>
    Function Add(Of T As {ISHGBase, New})(doc As XMLDoc, gewerk As Integer, name As String, layer As String, x As Double, y As Double, ParamArray fields() As String) As T
        Dim e As New T With {.GewerkID = gewerk, .Name = name, .AcadLayer = layer, .Document = doc.GraphDoc, .X = x, .Y = y}
        For i = 0 To fields.Length - 1 Step 2
            ThemeFields(e)(fields(i)) = fields(i + 1)
        Next
        doc.GraphDoc.GraphObjects.Add(e)
        Return e
    End Function

    ''' <summary>
    ''' Adds a rectangular room (GewerkID 49).
    ''' </summary>
    Function AddRoom(doc As XMLDoc, rkvId As String, x1 As Double, y1 As Double, x2 As Double, y2 As Double, ParamArray fields() As String) As ISHGPolyLine
        Dim room = Add(Of ISHGPolyLine)(doc, 49, "Raum " & rkvId, "RAUM", x1, y1, fields)
        room.RKVId = rkvId
        room.Points.AddRange({New ISH.ISHGeometrics.ISHPoint(x1, y1), New ISH.ISHGeometrics.ISHPoint(x2, y1), New ISH.ISHGeometrics.ISHPoint(x2, y2), New ISH.ISHGeometrics.ISHPoint(x1, y2)})
        Return room
    End Function

    Function ThemeFields(e As ISHGBase) As ISHTypeDescriptor
        Return CType(e.AttachedObjects, ISHGraphNode).ThemeFieldValues
    End Function
End Module

''' <summary>
''' Reads what the plug-in published to the host.
''' </summary>
Module Published
    Sub Clear()
        PlugInManager.Instance.Publications.Clear()
        PlugInManager.Instance.ElementsDataProviders.Clear()
    End Sub

    ''' <summary>
    ''' Publishes the plan through the elements data provider, as loading it does.
    ''' </summary>
    Sub PublishPlan(doc As XMLDoc)
        Clear()
        Call New KMPlanTools.KMToolsDataProvider().PublishData(doc)
    End Sub

    ''' <summary>
    ''' Name to value of the last record published to the data collector under key, or Nothing.
    ''' </summary>
    Function Record(key As String) As Dictionary(Of String, Object)
        Dim pub = PlugInManager.Instance.Publications.LastOrDefault(Function(p) p.Receiver = "GarlaRen.LROOEDataCollector" AndAlso p.Key = key)
        Return pub?.Data.ToDictionary(Function(kv) kv.Key, Function(kv) kv.Value.Value)
    End Function
End Module
