Namespace My

    ''' <summary>
    ''' My.Settings always returns the shared default MySettings instance.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Module MySettingsProperty

        ''' <summary>
        ''' With no setter, code cannot assign a different object to My.Settings; the help keyword
        ''' links editor help for this property to My.Settings.
        ''' </summary>
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.WindowsApplication1.My.MySettings
            Get
                ' Nothing is cached here, so every read calls MySettings.Default again and gets
                ' whatever that member returns.
                Return Global.WindowsApplication1.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
