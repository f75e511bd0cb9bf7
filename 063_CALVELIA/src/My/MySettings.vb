Namespace My

    Partial Friend NotInheritable Class MySettings

        ''' <summary>The SQL Server that the SELNOTIX databases are on: this machine unless the .config names another.</summary>
        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("127.0.0.1")>
        Public ReadOnly Property DataBaseServer As String
            Get
                Return CStr(Me("DataBaseServer"))
            End Get
        End Property

        ''' <summary>The SQL Server login of the SELNOTIX databases (all but FAX) and of FileIO's FILES helpers.</summary>
        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("SQLUSER")>
        Public ReadOnly Property DataBaseUser As String
            Get
                Return CStr(Me("DataBaseUser"))
            End Get
        End Property

        ''' <summary>The password of DataBaseUser on DataBaseServer.</summary>
        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("<db-password>")>
        Public ReadOnly Property DataBasePassword As String
            Get
                Return CStr(Me("DataBasePassword"))
            End Get
        End Property

        ''' <summary>The SQL Server login of the FAX database.</summary>
        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("FAXUSER")>
        Public ReadOnly Property FaxDataBaseUser As String
            Get
                Return CStr(Me("FaxDataBaseUser"))
            End Get
        End Property

        ''' <summary>The password of FaxDataBaseUser.</summary>
        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("<fax-db-password>")>
        Public ReadOnly Property FaxDataBasePassword As String
            Get
                Return CStr(Me("FaxDataBasePassword"))
            End Get
        End Property

        ''' <summary>The password of DataBaseUser with which FileIO's FILES helpers log on to localhost.</summary>
        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("YOUR_PASSWORD")>
        Public ReadOnly Property FileIODataBasePassword As String
            Get
                Return CStr(Me("FileIODataBasePassword"))
            End Get
        End Property

    End Class

End Namespace
