Imports ISH.XMLStructure
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports GarlaRen

Namespace Global.KMPlanTools.BLL.PlugIns
    ''' <summary>
    ''' Rules for numbering elements: which are numberable, how numbers read and move, and how
    ''' they are written back.
    ''' </summary>
    Public Interface INumElementsStrategy
        ''' <summary>
        ''' PropertyPublishConfig.GetConfig returns Nothing when the plan's folder holds no config
        ''' file, so a strategy given its result may have no Config.
        ''' </summary>
        Property Config As PropertyPublishConfig
        ReadOnly Property Name As String
        Function GetNetzLayerConfig(element As ISHGBase) As NetzLayerConfig
        Function IsElementNumberable(element As ISHGBase) As Boolean
        Function GetNumberableElements(element As ISHGBase) As List(Of NumberableElement)
        Function GetRvElement(element As ISHGBase) As ISHGBase
        Function GetRvElement(element As ISHGBase, tfv As ISHTypeDescriptor) As ISHGBase
        ''' <summary>
        ''' newNumber and newCount are nullable, so either can be passed as Nothing.
        ''' </summary>
        Sub UpdateNumberableElement(numElement As NumberableElement, list As List(Of NumberableElement), newNumber As Integer?, newCount As Integer?)
        Function GetNumberStr(stknr As String) As String
        ''' <summary>
        ''' GetNumberInt, GetRangeCount and GetMaxNumber return Integer?, so Nothing is a possible
        ''' result where the string and Boolean members always give a value.
        ''' </summary>
        Function GetNumberInt(stknr As String) As Integer?
        Function IsRange(stknr As String) As Boolean
        Function GetRangeCount(stknr As String) As Integer?
        Function IsSameSTK(stknr1 As String, stknr2 As String) As Boolean
        Function GetMaxNumber(list As List(Of NumberableElement)) As Integer?
        Sub WriteNumberableList(list As List(Of NumberableElement))
        Sub ConnectToRV(element As NumberableElement)
        Sub DisconnectFromRV(element As NumberableElement)
    End Interface
End Namespace
