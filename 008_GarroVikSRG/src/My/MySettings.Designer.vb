Option Strict On
Option Explicit On


Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.10.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("TbOlm5J/NVjbfpKJgLY/Q2se1RJat20iqn97IQvsTDAOuMA7+UoYldHa5bavuD9HLOI+B7LwV"& _ 
            "+TzlAq1yPadazdw7gU1mLz/k/rc+9Rl8PsodHmRA27aFOwxXWBn/7xvgFVDH0Gc0NAsit7GKCm0ng"& _ 
            "==")>  _
        Public ReadOnly Property URLDEV() As String
            Get
                Return CType(Me("URLDEV"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("bOmU0QE27vLffzUAkoXlY2OsClUKM3LTGOKMjoHtEvY=")>  _
        Public ReadOnly Property ACTION() As String
            Get
                Return CType(Me("ACTION"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("s++4+KicKS5NwIeTnMM37A==")>  _
        Public ReadOnly Property PARAM() As String
            Get
                Return CType(Me("PARAM"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("5hwFAq7qK4/zsQLGXeLAnA==")>  _
        Public ReadOnly Property RESULT() As String
            Get
                Return CType(Me("RESULT"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("TbOlm5J/NVjbfpKJgLY/QzWQ3XCeLXtI79AV2uxsk2tWNZtJAR8aww1Dc7U096BPq28sKEC91"& _ 
            "XLlJAwhJ2PcpHtRRB4TKFtDC7tb3b9mhcm3KjRCfUo3NV27sESRrOz7")>  _
        Public ReadOnly Property URL() As String
            Get
                Return CType(Me("URL"),String)
            End Get
        End Property
    End Class
End Namespace
