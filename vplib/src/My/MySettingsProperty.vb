Namespace My

    ''' <summary>
    ''' My.Settings: the shared MySettings instance.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.vplib.My.MySettings
            Get
                ' Reads go through MySettings.Default, so Register.rgstrgetAbout gets
                ' My.Settings.emailReg from that one instance.
                Return Global.vplib.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
