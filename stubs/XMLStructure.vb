' Stand-in for the host CAD program: its project, document and theme-field structure (ISH.XMLStructure). Not the real host.
Imports System.ComponentModel
Imports ISH.ISH2DEngine.ISHDocuments
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.ISHCollections

Namespace ISH.XMLStructure
    Public Interface IElementsDataProvider
        ReadOnly Property Name As String
        ReadOnly Property ProvidedName As String
        ReadOnly Property ProvidedName2 As String
        ReadOnly Property ProvidedName3 As String
        ReadOnly Property SupportsPublishDataByData As Boolean
        ReadOnly Property SupportsPublishDataByDoc As Boolean
        ReadOnly Property SupportsPulishAll As Boolean
        ReadOnly Property SupportsQuery As Boolean
        Function PublishAll(Doc As XMLDocument.XMLDoc) As Integer
        Function PublishData(Doc As XMLDocument.XMLDoc) As Integer
        Function PublishData(data As IList) As Integer
        Function QueryData(Doc As XMLDocument.XMLDoc) As Object
    End Interface

    Public Class ISHDataSource
    End Class

    Public Class ActiveProjectChangedEventArgs
        Inherits EventArgs
    End Class

    Public Class XMLProject
        Private ReadOnly m_DataSources As New Dictionary(Of String, ISHDataSource)
        Private Shared m_ActiveProject As XMLProject

        Public Shared Event ActiveProjectChanged(sender As Object, e As ActiveProjectChangedEventArgs)

        ''' <summary>
        ''' A project with one data source per name; the first is the default one.
        ''' </summary>
        Public Sub New(ParamArray dataSourceNames As String())
            For Each dsName In dataSourceNames
                m_DataSources(dsName) = New ISHDataSource()
                If DefaultDataSource Is Nothing Then DefaultDataSource = m_DataSources(dsName)
            Next
        End Sub

        Public Shared Property ActiveProject As XMLProject
            Get
                Return m_ActiveProject
            End Get
            Set(value As XMLProject)
                m_ActiveProject = value
                RaiseEvent ActiveProjectChanged(Nothing, New ActiveProjectChangedEventArgs())
            End Set
        End Property

        Public ReadOnly Property DefaultDataSource As ISHDataSource

        Public Function GetDataSource(name As String) As ISHDataSource
            Return If(m_DataSources.ContainsKey(name), m_DataSources(name), Nothing)
        End Function
    End Class

    ''' <summary>
    ''' The theme fields of one element, read and written through its graph node's store.
    ''' </summary>
    Public Class ISHTypeDescriptor
        Private ReadOnly m_Node As ISHGraphNode

        Public Sub New(node As ISHGraphNode)
            m_Node = node
        End Sub

        Default Public Property Item(name As String) As Object
            Get
                Return m_Node.ThemeFieldValColl(name)
            End Get
            Set(value As Object)
                m_Node.ThemeFieldValColl(name) = If(value Is Nothing, Nothing, value.ToString())
            End Set
        End Property

        ''' <summary>
        ''' The same store; names are case-insensitive, so lower-case keys reach it too.
        ''' </summary>
        Public ReadOnly Property Values As ISHStringDictonary
            Get
                Return m_Node.ThemeFieldValColl
            End Get
        End Property

        Public ReadOnly Property CallerClass As Object
            Get
                Return m_Node
            End Get
        End Property

        Public Function GetProperty(name As String) As PropertyDescriptor
            Return New ThemeFieldDescriptor(name)
        End Function

        Private Class ThemeFieldDescriptor
            Inherits PropertyDescriptor

            Public Sub New(name As String)
                MyBase.New(name, Nothing)
            End Sub

            Public Overrides ReadOnly Property ComponentType As Type = GetType(ISHTypeDescriptor)
            Public Overrides ReadOnly Property IsReadOnly As Boolean = False
            Public Overrides ReadOnly Property PropertyType As Type = GetType(String)

            Public Overrides Function CanResetValue(component As Object) As Boolean
                Return False
            End Function

            Public Overrides Function GetValue(component As Object) As Object
                Return CType(component, ISHTypeDescriptor)(Name)
            End Function

            Public Overrides Sub ResetValue(component As Object)
            End Sub

            Public Overrides Sub SetValue(component As Object, value As Object)
                CType(component, ISHTypeDescriptor)(Name) = value
            End Sub

            Public Overrides Function ShouldSerializeValue(component As Object) As Boolean
                Return True
            End Function
        End Class
    End Class

    ''' <summary>
    ''' The theme-field node attached to a graph element.
    ''' </summary>
    Public Class ISHGraphNode
        Public Sub New(element As ISHGBase)
            GElement = element
            ThemeFieldValues = New ISHTypeDescriptor(Me)
        End Sub

        Public ReadOnly Property GElement As ISHGBase
        Public ReadOnly Property ThemeFieldValColl As New ISHStringDictonary
        Public ReadOnly Property ThemeFieldValues As ISHTypeDescriptor
    End Class
End Namespace

Namespace ISH.XMLStructure.XMLDocument
    Public Class XMLDoc
        Public Shared Property CurrentXMLDoc As XMLDoc

        ''' <summary>
        ''' Opens a plan file in the stand-in's own XML format:
        ''' &lt;Plan&gt; with &lt;Room RKVId Name Points="x,y x,y ..."&gt;, &lt;Icon&gt; and &lt;Group&gt;
        ''' (Name GewerkID Layer Block X Y RKVId), each holding &lt;Field Name Value/&gt; theme fields.
        ''' </summary>
        Public Shared Function Open(path As String) As XMLDoc
            Dim graphDoc As New ISHGDocument()
            For Each node In XDocument.Load(path).Root.Elements()
                Dim elem As ISHGBase
                Select Case node.Name.LocalName
                    Case "Room"
                        Dim room As New ISHGPolyLine With {.GewerkID = 49}
                        For Each pair In node.@Points.Split(" "c)
                            room.Points.Add(New ISH.ISHGeometrics.ISHPoint(Num(pair.Split(","c)(0)), Num(pair.Split(","c)(1))))
                        Next
                        room.X = room.Points(0).X
                        room.Y = room.Points(0).Y
                        elem = room
                    Case "Icon"
                        elem = New ISHGIcon()
                    Case Else
                        elem = New ISHGGroupInstance()
                End Select
                If node.@GewerkID IsNot Nothing Then elem.GewerkID = CInt(node.@GewerkID)
                If node.@X IsNot Nothing Then elem.X = Num(node.@X)
                If node.@Y IsNot Nothing Then elem.Y = Num(node.@Y)
                elem.Name = If(node.@Name, "")
                elem.RKVId = If(node.@RKVId, "")
                elem.AcadLayer = If(node.@Layer, "")
                elem.BlockName = If(node.@Block, "")
                elem.Document = graphDoc
                For Each field In node.<Field>
                    CType(elem.AttachedObjects, ISHGraphNode).ThemeFieldValColl(field.@Name) = field.@Value
                Next
                graphDoc.GraphObjects.Add(elem)
            Next
            Return New XMLDoc(System.IO.Path.GetFullPath(path), graphDoc)
        End Function

        Private Shared Function Num(text As String) As Double
            Return Double.Parse(text, Globalization.CultureInfo.InvariantCulture)
        End Function

        Public Sub New(xmlPath As String, graphDoc As ISHGDocument)
            Me.XMLPath = xmlPath
            Me.GraphDoc = graphDoc
        End Sub

        Public ReadOnly Property XMLPath As String
        Public ReadOnly Property GraphDoc As ISHGDocument
    End Class
End Namespace
