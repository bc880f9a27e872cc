Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' Application settings of the DriveTestClient (Settings.settings beside this file): the pipe
    ''' name and the timeouts in ms, read from GarroVikDriveTestClient.exe.config.
    ''' </summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("LDDriveTestPipe")>
        Public ReadOnly Property AppSettings_PipeName() As String
            Get
                Return CType(Me("AppSettings_PipeName"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("30000")>
        Public ReadOnly Property AppSettings_DTServerStart_Timeout() As Integer
            Get
                Return CType(Me("AppSettings_DTServerStart_Timeout"), Integer)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("2500")>
        Public ReadOnly Property AppSettings_DTServerCMD_Timeout() As Integer
            Get
                Return CType(Me("AppSettings_DTServerCMD_Timeout"), Integer)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("5000")>
        Public ReadOnly Property AppSettings_DTServerStopCMD_Timeout() As Integer
            Get
                Return CType(Me("AppSettings_DTServerStopCMD_Timeout"), Integer)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("10000")>
        Public ReadOnly Property AppSettings_DTServerExitCMD_Timeout() As Integer
            Get
                Return CType(Me("AppSettings_DTServerExitCMD_Timeout"), Integer)
            End Get
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.GarroVik.DriveTestClient.My.MySettings
            Get
                Return Global.GarroVik.DriveTestClient.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
