Namespace My

    Partial Friend NotInheritable Class MySettings

        ''' <summary>The SQL Server that the SELNOTIX databases are on: this machine unless the .config names another.</summary>
        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("127.0.0.1")>
        Public ReadOnly Property DataBaseServer As String
            Get
                Return CStr(Me("DataBaseServer"))
            End Get
        End Property

    End Class

End Namespace
