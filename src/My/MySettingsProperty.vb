Namespace My

    ''' <summary>
    ''' Exposes the settings class as My.Settings.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        ''' <summary>
        ''' Each read returns MySettings.Default rather than building a settings object, so a value
        ''' set through My.Settings is what every later read sees.
        ''' </summary>
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.brateLor.My.MySettings
            Get
                ' Because MyApplication sets SaveMySettingsOnExit, changes made here are saved
                ' when the program exits.
                Return Global.brateLor.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
