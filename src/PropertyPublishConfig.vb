Imports System.IO
Imports System.Xml.Serialization
Imports ISH.XMLStructure
Imports ISH.XMLStructure.XMLDocument

''' <summary>
''' Settings for publishing and numbering, kept as propertypublishconfig.xml beside the plan.
''' </summary>
Public Class PropertyPublishConfig
    Private Const FileName As String = "propertypublishconfig.xml"

    ''' <summary>
    ''' Chooses the publishing strategy, e.g. "LAYER".
    ''' </summary>
    Public Property ConfigType As String = ""

    Public Property NetzLayer As New List(Of NetzLayerConfig)

    ''' <summary>
    ''' Block name patterns (Like) of the distribution boards.
    ''' </summary>
    Public Property VerteilerBlockNames As String()

    ''' <summary>
    ''' The attributes that hold an element's circuit number, in the order they are read.
    ''' </summary>
    Public Property SymbSTKNRAtts As String() = {}

    ''' <summary>
    ''' The first circuit-number attribute, the one that numbering writes.
    ''' </summary>
    <XmlIgnore>
    Public ReadOnly Property SymbSTKNRAtt As String
        Get
            Return SymbSTKNRAtts.FirstOrDefault()
        End Get
    End Property

    ''' <summary>
    ''' Block name patterns (Like) of the patch boards.
    ''' </summary>
    Public Property RvBlockNamesArr As String() = {}

    Public Property NumElementsRvConnectionAttributeName As String = ""

    ''' <summary>
    ''' "#AARRGGBB"
    ''' </summary>
    Public Property NumElementsHighlightColorSorted As String = ""
    Public Property NumElementsHighlightColorUnSorted As String = ""

    ''' <summary>
    ''' Outlet name: {0} is the board number, {1} the circuit number cut after the digits that
    ''' follow VerteilerabgangSeparator.
    ''' </summary>
    Public Property VerteilerabgangTemplate As String = ""
    Public Property VerteilerabgangSeparator As String = ""

    ''' <summary>
    ''' The value of the first circuit-number attribute that holds one, else Nothing.
    ''' </summary>
    Public Function GetSTKNR(tfv As ISHTypeDescriptor) As String
        For Each att In SymbSTKNRAtts
            Dim value As String = CStr(tfv(att))
            If value <> String.Empty Then Return value
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' E.g. template "{0}-{1}", separator "." with "3.12a" and "UV1" gives "UV1-3.12". Without the
    ''' separator the circuit number stays whole.
    ''' </summary>
    Public Function GetVerteilerabgang(stkNr As String, vertNr As String) As String
        Dim stkr As String = stkNr
        Dim sepIdx As Integer = stkNr.IndexOf(VerteilerabgangSeparator)
        If sepIdx >= 0 Then
            Dim cut As Integer = sepIdx + VerteilerabgangSeparator.Length
            While cut < stkNr.Length AndAlso Char.IsDigit(stkNr(cut))
                cut += 1
            End While
            stkr = stkNr.Substring(0, cut)
        End If
        Return String.Format(VerteilerabgangTemplate, vertNr, stkr)
    End Function

    ''' <summary>
    ''' The config beside the plan, or Nothing where there is none.
    ''' </summary>
    Public Shared Function GetConfig(doc As XMLDoc) As PropertyPublishConfig
        If Not File.Exists(ConfigPath(doc)) Then Return Nothing
        Using stream As New FileStream(ConfigPath(doc), FileMode.Open, FileAccess.Read)
            Return New XmlSerializer(GetType(PropertyPublishConfig), "").Deserialize(stream)
        End Using
    End Function

    Public Shared Sub SaveConfig(doc As XMLDoc, config As PropertyPublishConfig)
        Using stream As New FileStream(ConfigPath(doc), FileMode.Create)
            Call New XmlSerializer(GetType(PropertyPublishConfig), "").Serialize(stream, config)
        End Using
    End Sub

    ''' <summary>
    ''' The config file is looked up only in the plan's own folder.
    ''' </summary>
    Private Shared Function ConfigPath(doc As XMLDoc) As String
        Return Path.Combine(Path.GetDirectoryName(doc.XMLPath), FileName)
    End Function
End Class

''' <summary>
''' A net: the layer patterns (Like) of its elements and the room attribute with its board number.
''' </summary>
Public Class NetzLayerConfig
    Public Property Netz As String = ""
    Public Property Layers As String() = {}
    Public Property RaumBlockVertNrAtt As String = ""
End Class
