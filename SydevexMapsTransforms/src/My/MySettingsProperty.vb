Namespace My
    ''' <summary>
    ''' My.Settings, as the settings designer emits it beside MySettings.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.Sydevex.Maps.Transforms.My.MySettings
            Get
                Return Global.Sydevex.Maps.Transforms.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
