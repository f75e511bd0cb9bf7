' Holds the PDF engine's application-scoped settings, the file names of the ICAO and FAA ATC form
' templates, and exposes them through My.Settings. Each value comes from the application's
' .config, or from its DefaultSettingValue when the .config has none.
Namespace My

    ''' <summary>Settings of the PDF engine: the file names of the ATC form templates in the template folder.</summary>
    Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' Synchronized wraps the one instance so that threads reading it take turns; Settings
        ''' below hands out this same instance to all callers.
        ''' </summary>
        Friend Shared ReadOnly [Default] As MySettings = CType(Synchronized(New MySettings()), MySettings)

        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("FullICAOATCForm_v2_0.pdf")>
        Public ReadOnly Property FullICAOATCForm_PDF_FileName As String
            Get
                Return CStr(Me("FullICAOATCForm_PDF_FileName"))
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("FullFAAATCForm.pdf")>
        Public ReadOnly Property FullFAAATCForm_PDF_FileName As String
            Get
                Return CStr(Me("FullFAAATCForm_PDF_FileName"))
            End Get
        End Property
    End Class

    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings As MySettings
            Get
                Return MySettings.Default
            End Get
        End Property
    End Module

End Namespace
