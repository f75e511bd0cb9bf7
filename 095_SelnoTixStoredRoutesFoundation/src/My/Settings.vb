' Provides one shared settings object, reached as My.Settings through the module below, whose
' ValidateOnlySyntax value is read and written by name through the ApplicationSettingsBase
' indexer.
Namespace My

    ''' <summary>
    ''' The project's settings (My.Settings). ValidateOnlySyntax is a user setting, text "TRUE" or
    ''' "FALSE", "TRUE" unless the user.config holds another value.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' Synchronized wraps the new instance so that reads and writes from several threads are
        ''' locked; every caller of Default gets this same wrapped object.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("TRUE")>
        Public Property ValidateOnlySyntax() As String
            Get
                ' The indexer returns Object, so the value is cast to String; the key must match
                ' the property name exactly or the lookup fails.
                Return CType(Me("ValidateOnlySyntax"), String)
            End Get
            Set(ByVal value As String)
                Me("ValidateOnlySyntax") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.SelnoTix.StoredRoutesFoundation.My.MySettings
            Get
                Return Global.SelnoTix.StoredRoutesFoundation.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
