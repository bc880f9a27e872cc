Namespace My

    ''' <summary>
    ''' My.Settings for the settings class in MySettings.Designer.vb.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.GarroVik.SRG.My.MySettings
            Get
                Return Global.GarroVik.SRG.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
