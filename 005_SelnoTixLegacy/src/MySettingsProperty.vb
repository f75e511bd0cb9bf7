' Makes My.Settings available as a property that returns MySettings.Default; HideModuleName keeps
' the module name out of IntelliSense so callers see only My.Settings.
Namespace My
    ''' <summary>
    ''' My.Settings: the shared MySettings instance.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.SelnoTix.Legacy.My.MySettings
            Get
                Return Global.SelnoTix.Legacy.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
