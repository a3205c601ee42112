Namespace My.Resources
    ''' <summary>
    ''' The resources of Resources.resx.
    ''' </summary>
    Friend Module Resources
        Private m_ResourceManager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If m_ResourceManager Is Nothing Then
                    m_ResourceManager = New Global.System.Resources.ResourceManager("GarlaRen.Resources", GetType(Resources).Assembly)
                End If
                Return m_ResourceManager
            End Get
        End Property

        ''' <summary>
        ''' The icon of the panel's window.
        ''' </summary>
        Friend ReadOnly Property PlugInIcon() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PlugInIcon"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
