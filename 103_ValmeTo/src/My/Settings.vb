' Stores user-scoped settings through ApplicationSettingsBase. All access goes through one shared,
' synchronized instance, exposed both as Default and as My.Settings.
Namespace My

    ''' <summary>
    ''' The program's user settings (user.config): the display the main window was last on.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' Synchronized wraps the single instance so that reads and writes from several threads are
        ''' serialized.
        ''' </summary>
        Private Shared s_Default As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return s_Default
            End Get
        End Property

        ''' <summary>
        ''' When no value has been saved yet, such as on a first run, the property reads the
        ''' empty-string default.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property CurrentDisplay() As String
            Get
                Return CType(Me("CurrentDisplay"), String)
            End Get
            Set(ByVal value As String)
                Me("CurrentDisplay") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MySettingsProperty

        ''' <summary>
        ''' Lets code write My.Settings.CurrentDisplay in place of
        ''' MySettings.Default.CurrentDisplay.
        ''' </summary>
        Friend ReadOnly Property Settings() As Global.ValmeTo.My.MySettings
            Get
                Return Global.ValmeTo.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
