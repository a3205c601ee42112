Namespace My
    ''' <summary>
    ''' The settings of Settings.settings.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Public Shared ReadOnly Property [Default] As MySettings = CType(Synchronized(New MySettings()), MySettings)

        ''' <summary>
        ''' Name of the project's data source that the panel works on.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("KMTools")>
        Public ReadOnly Property DataSource() As String
            Get
                Return CType(Me("DataSource"), String)
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("RAUM_TUERSCHILD_NUMMER")>
        Public Property usSrcAttrib() As String
            Get
                Return CType(Me("usSrcAttrib"), String)
            End Get
            Set(value As String)
                Me("usSrcAttrib") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("RNR")>
        Public Property usDestAttribs() As String
            Get
                Return CType(Me("usDestAttribs"), String)
            End Get
            Set(value As String)
                Me("usDestAttribs") = value
            End Set
        End Property
    End Class

    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.GarlaRen.My.MySettings
            Get
                Return Global.GarlaRen.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
