Namespace My

    ''' <summary>
    ''' The library's settings (Settings.settings style, written by hand): the exception report
    ''' switches. A host program overrides them in its .config, section
    ''' applicationSettings/GarroVik.Tools.My.MySettings.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public ReadOnly Property ExceptionHandler_TakeScreenshot() As Boolean
            Get
                Return CType(Me("ExceptionHandler_TakeScreenshot"), Boolean)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public ReadOnly Property ExceptionHandler_DisplayDialogLevel() As Integer
            Get
                Return CType(Me("ExceptionHandler_DisplayDialogLevel"), Integer)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public ReadOnly Property ExceptionHandler_TakeScreenshotLogLevel() As Integer
            Get
                Return CType(Me("ExceptionHandler_TakeScreenshotLogLevel"), Integer)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public ReadOnly Property ExceptionHandler_DisplayDialog_UnHandledExceptions() As Boolean
            Get
                Return CType(Me("ExceptionHandler_DisplayDialog_UnHandledExceptions"), Boolean)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public ReadOnly Property ExceptionHandler_IgnoreDebugErrors() As Boolean
            Get
                Return CType(Me("ExceptionHandler_IgnoreDebugErrors"), Boolean)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public ReadOnly Property ExceptionHandler_KillAppOnException() As Boolean
            Get
                Return CType(Me("ExceptionHandler_KillAppOnException"), Boolean)
            End Get
        End Property

    End Class

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.GarroVik.Tools.My.MySettings
            Get
                Return Global.GarroVik.Tools.My.MySettings.Default
            End Get
        End Property
    End Module

End Namespace
