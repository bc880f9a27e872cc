Namespace My

    ''' <summary>
    ''' The library's settings (Settings.settings style, written by hand): whether the flasher
    ''' only flashes boxes whose identifier matches the hex file. A host program overrides it in
    ''' its .config, section applicationSettings/GarroVik.My.MySettings.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public ReadOnly Property AppSettings_FlashToolCBHexFileCheck() As Boolean
            Get
                Return CType(Me("AppSettings_FlashToolCBHexFileCheck"), Boolean)
            End Get
        End Property

    End Class

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.GarroVik.My.MySettings
            Get
                Return Global.GarroVik.My.MySettings.Default
            End Get
        End Property
    End Module

End Namespace
