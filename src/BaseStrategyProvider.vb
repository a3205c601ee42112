' Base for publishing strategies that exposes the config, the shared PlugInManager instance and a
' source name; PublishData does nothing until a subclass such as DefaultStrategyProvider overrides
' it.
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.PlugInLib

Public Class BaseStrategyProvider
    Protected Const SourcePlugIn As String = "KMTools"
    Property Config As PropertyPublishConfig

    Protected ReadOnly Property PMan As PlugInManager
        Get
            Return PlugInManager.Instance
        End Get
    End Property

    Public Overridable Sub PublishData(rooms As IEnumerable(Of ISHGBase), elements As IEnumerable(Of ISHGBase))
    End Sub
End Class
