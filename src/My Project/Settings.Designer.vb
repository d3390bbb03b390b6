Namespace My

    ''' <summary>
    ''' The library's settings (Settings.settings). CarpetaDesarrollo is the folder that Paths.AppPath
    ''' reads the menus from in design mode and in the development locations.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("\\192.168.1.202\SDELSOL-Desarrollo\SDELSOL-Desarrollo\Proyectos\En curso\Suite 2016\SuiteWELTEVAN\_Compilado")>
        Public Property CarpetaDesarrollo() As String
            Get
                Return CType(Me("CarpetaDesarrollo"), String)
            End Get
            Set(ByVal value As String)
                Me("CarpetaDesarrollo") = value
            End Set
        End Property
    End Class

    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.FormsWELTEVAN.My.MySettings
            Get
                Return Global.FormsWELTEVAN.My.MySettings.Default
            End Get
        End Property
    End Module

End Namespace
