' Exports element properties from a drawing by taking the rooms and the electrical and common
' elements out of its graph objects and handing both sets to a publishing strategy. PublishData
' picks LayerStrategyProvider when the document's PropertyPublishConfig has ConfigType LAYER, and
' DefaultStrategyProvider otherwise. It stores the config on the chosen strategy and passes it
' both collections. PublishAll simply forwards to PublishData. Only document-based publishing is
' implemented: the list overload and QueryData throw NotImplementedException, which matches what
' the Supports flags report.
Imports ISH.Win.Forms.Elements
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.XMLStructure.XMLDocument

Imports ISH.XMLStructure
Imports ISH.PlugInLib
Imports ISH.LogHandler
Imports System.IO
Imports System.Xml.Serialization

Namespace KMPlanTools
    Public Class KMToolsDataProvider
        Implements IElementsDataProvider

        Const SourcePlugIn As String = "KMTools"

        Private m_PManager As PlugInManager
        Private m_ds As ISHDataSource

        Private _CurrentProvider As BaseStrategyProvider

        ''' <summary>
        ''' Replaced on every PublishData call, so it holds the strategy from the most recent run,
        ''' or Nothing before the first run.
        ''' </summary>
        Public Property CurrentProvider() As BaseStrategyProvider
            Get
                Return _CurrentProvider
            End Get
            Set(ByVal value As BaseStrategyProvider)
                _CurrentProvider = value
            End Set
        End Property


        ''' <summary>
        ''' Leaves m_PManager and m_ds as Nothing; PublishData does not read either of them.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(ByVal PManager As PlugInManager, ByVal ds As ISH.XMLStructure.ISHDataSource)
            m_PManager = PManager
            m_ds = ds
        End Sub

#Region "IDataProvider Member"


        ReadOnly Property Name() As String Implements ISH.XMLStructure.IElementsDataProvider.Name
            Get
                Return "KMToolsData"
            End Get
        End Property

        ReadOnly Property ProvidedName() As String Implements ISH.XMLStructure.IElementsDataProvider.ProvidedName
            Get
                Return "KMPlanTools"
            End Get
        End Property

        ReadOnly Property ProvidedName2() As String Implements ISH.XMLStructure.IElementsDataProvider.ProvidedName2
            Get
                Return String.Empty

            End Get
        End Property

        ReadOnly Property ProvidedName3() As String Implements ISH.XMLStructure.IElementsDataProvider.ProvidedName3
            Get
                Return String.Empty

            End Get
        End Property

        ''' <summary>
        ''' Neither publish method assigns a return value, so both return the Integer default of 0,
        ''' whether publishing succeeds or is caught by the error handler.
        ''' </summary>
        Public Function PublishAll(ByVal Doc As XMLDoc) As Integer Implements ISH.XMLStructure.IElementsDataProvider.PublishAll
            PublishData(Doc)

        End Function

        Public Function PublishData(ByVal Doc As XMLDoc) As Integer Implements ISH.XMLStructure.IElementsDataProvider.PublishData
            Try
                ' Rooms are the objects with GewerkID 49. This query is deferred, so it runs each
                ' time the strategy enumerates it, against the live GraphObjects collection.
                Dim rooms As IEnumerable(Of ISHGBase) = From room As ISHGBase In Doc.GraphDoc.GraphObjects Where room.GewerkID = 49
                ' Only objects with GewerkID 223, 1002 or 1004 qualify, and their runtime type
                ' name must equal ISHGIcon or ISHGGroupInstance. Comparing names rather than using
                ' TypeOf leaves out subclasses. ToArray fixes the set once, which matters because
                ' LayerStrategyProvider walks the elements in two separate loops.
                Dim electricAndCommonElm As ISHGBase() = (From elm As ISHGBase In Doc.GraphDoc.GraphObjects _
                                                        Where (elm.GewerkID = 223 OrElse elm.GewerkID = 1002 OrElse elm.GewerkID = 1004) _
                                                        AndAlso (elm.GetType().Name = GetType(ISHGIcon).Name OrElse elm.GetType().Name = GetType(ISHGGroupInstance).Name) _
                                                        Select elm).ToArray()


                ' GetConfig may return Nothing. In that case the default strategy runs and
                ' receives Nothing as its Config.
                Dim config As PropertyPublishConfig = PropertyPublishConfig.GetConfig(Doc)

                If config IsNot Nothing Then
                    ' ConfigType is matched case-insensitively; any other value runs the default
                    ' strategy.
                    Select Case config.ConfigType.ToUpper()
                        Case "LAYER"
                            CurrentProvider = New LayerStrategyProvider()
                        Case Else
                            CurrentProvider = New DefaultStrategyProvider()
                    End Select

                Else
                    CurrentProvider = New DefaultStrategyProvider()
                End If

                ' Config must be assigned before PublishData is called, because the layer strategy
                ' reads Config.NetzLayer and Config.VerteilerBlockNames at the very start of its
                ' run.
                CurrentProvider.Config = config
                CurrentProvider.PublishData(rooms, electricAndCommonElm)
            Catch ex As Exception
                ' Any exception from strategy selection or from the strategy itself is logged here
                ' and swallowed, so the caller sees the same 0 result as on success.
                LogError(GetType(KMToolsDataProvider), "Fehler beim exportieren der Eigenschaften.", ex)
            End Try
        End Function

        Public Function PublishData(ByVal data As System.Collections.IList) As Integer Implements ISH.XMLStructure.IElementsDataProvider.PublishData
            Throw New NotImplementedException()
        End Function

        Public Function QueryData(ByVal Doc As XMLDoc) As Object Implements ISH.XMLStructure.IElementsDataProvider.QueryData
            Throw New NotImplementedException()
        End Function

        ReadOnly Property SupportsPublishDataByData() As Boolean Implements ISH.XMLStructure.IElementsDataProvider.SupportsPublishDataByData
            Get
                Return False
            End Get
        End Property

        ReadOnly Property SupportsPublishDataByDoc() As Boolean Implements ISH.XMLStructure.IElementsDataProvider.SupportsPublishDataByDoc
            Get
                Return True
            End Get
        End Property

        ReadOnly Property SupportsPulishAll() As Boolean Implements ISH.XMLStructure.IElementsDataProvider.SupportsPulishAll
            Get
                Return True
            End Get
        End Property

        ReadOnly Property SupportsQuery() As Boolean Implements ISH.XMLStructure.IElementsDataProvider.SupportsQuery
            Get
                Return False
            End Get
        End Property


#End Region


    End Class
End Namespace
