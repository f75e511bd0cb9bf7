Imports System.Configuration
Imports System.Data.SqlClient
Imports SelnoTix.VB.Tests.SqlServerStandIn

Namespace CalveliaWindTests
    ' The legacy helper kit against the SQL Server stand-in: its setting DataBaseServer points at the stand-in,
    ' whose databases SELNOTIX, SMS and WX (the names the code gives) hold 063's Schema.sql.
    Public Class CalveliaDatabaseTests
        Private Shared ReadOnly s_Loaded As New Lazy(Of Boolean)(
            Function()
                For Each catalog In {"SELNOTIX", "SMS", "WX", "FILES"}
                    SqlServer.LoadDatabase(catalog, "063_CALVELIA/src/Schema.sql")
                Next
                SqlServer.Execute("WX", "INSERT INTO APTUPD (ICAO, IATA, NAME, VAR, ELEV, RUNW, LAT, LON) VALUES ('EKCH', 'CPH', 'KASTRUP', 3, 17, 3, 55.62, 12.65)")
                Return True
            End Function)

        Private Shared ReadOnly Property Settings As ApplicationSettingsBase
            Get
                Dim type = GetType(CALVELIA.SELNOTIX.DataBase).Assembly.GetType("CALVELIA.My.MySettings")
                Return CType(type.GetProperty("Default").GetValue(Nothing), ApplicationSettingsBase)
            End Get
        End Property

        Private Shared Sub UseStandIn()
            Settings("DataBaseServer") = "127.0.0.1," & SqlServer.Port
            Assert.True(s_Loaded.Value)
        End Sub

        ' A file is written to the FILES database of the local server by its id and description, and read back with
        ' them (FileIO names the server "localhost"); an id with no row reads as Nothing.
        <Fact>
        Public Sub FileIsWrittenToTheFilesDatabaseByItsId()
            UseStandIn()
            SqlServer.ServeOnLocalhost()
            Dim id = "WINDTABLE-" & Guid.NewGuid().ToString("N")
            Dim data = Text.Encoding.ASCII.GetBytes("FL340 270/45")

            Assert.True(CALVELIA.SELNOTIX.FileIO.DBWriteBuffer(data, id, "Wind table"))
            Dim info As New CALVELIA.SELNOTIX.FileInfoClass With {.FileID = id}
            Assert.Equal(data, CALVELIA.SELNOTIX.FileIO.DBReadBuffer(info))
            Assert.Equal("Wind table", info.FileDescription)
            Assert.Null(CALVELIA.SELNOTIX.FileIO.DBReadBuffer(id & "-MISSING"))
        End Sub

        ' Settings are saved and read back through ADODB (a second save replaces the first, an unknown key gives
        ' the default), objects are saved with sp_UpdateObject and loaded back (SOAP; an unknown name gives Nothing),
        ' and an airport is read from WX.
        <Fact>
        Public Sub SettingsObjectsAndAirportsAreKeptInTheDatabases()
            UseStandIn()
            CALVELIA.SELNOTIX.DBRegistry.DBSaveSetting("PPS", "Paths", "Home", "C:\PPS")
            CALVELIA.SELNOTIX.DBRegistry.DBSaveSetting("PPS", "Paths", "Home", "D:\PPS")
            Assert.Equal("D:\PPS", CALVELIA.SELNOTIX.DBRegistry.DBGetSetting("PPS", "Paths", "Home", "none"))
            Assert.Equal("none", CALVELIA.SELNOTIX.DBRegistry.DBGetSetting("PPS", "Paths", "Work", "none"))

            CALVELIA.SELNOTIX.Serialization.SaveObjectToDatabase(New ArrayList From {"EKCH", 42}, "PPS", "Recent")
            CALVELIA.SELNOTIX.Serialization.SaveObjectToDatabase(New ArrayList From {"ENGM"}, "PPS", "Recent")
            Assert.Equal(New Object() {"ENGM"}, CType(CALVELIA.SELNOTIX.Serialization.LoadObjectFromDatabase("PPS", "Recent"), ArrayList).ToArray())
            Assert.Null(CALVELIA.SELNOTIX.Serialization.LoadObjectFromDatabase("PPS", "Missing"))

            Dim airport As New CALVELIA.SELNOTIX.Airport("EKCH")
            Assert.Equal("KASTRUP", airport.Name)
            Assert.Equal(17, airport.Elev)
            Assert.Equal(55.62, airport.Lat)
        End Sub

        ' An SMS is queued as a row of SMS_MESSAGE for the sender AS-TECH-SUP; when the database can't be
        ' reached the error is thrown, or swallowed when the call is safe. (Mail is never sent from here.)
        <Fact>
        Public Sub SmsIsQueuedInTheSmsDatabase()
            UseStandIn()
            Dim text = "WIND FILES LATE " & Guid.NewGuid().ToString("N")
            CALVELIA.SELNOTIX.Messanging.SendSMS("+4512345678", text)
            Using connection As New SqlConnection(SqlServer.ConnectionString("SMS"))
                connection.Open()
                Using command As New SqlCommand("SELECT [USER], NUMBER, SENT FROM SMS_MESSAGE WHERE MESSAGE = @Text", connection)
                    command.Parameters.AddWithValue("@Text", text)
                    Using reader = command.ExecuteReader()
                        Assert.True(reader.Read())
                        Assert.Equal({"AS-TECH-SUP", "+4512345678"}, {reader.GetString(0), reader.GetString(1)})
                        Assert.False(reader.GetBoolean(2))
                    End Using
                End Using
            End Using

            Dim closed As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            closed.Start()
            Dim closedPort = CType(closed.LocalEndpoint, Net.IPEndPoint).Port
            closed.Stop()
            Settings("DataBaseServer") = "127.0.0.1," & closedPort
            Try
                Assert.ThrowsAny(Of Exception)(Sub() CALVELIA.SELNOTIX.Messanging.SendSMS("+4512345678", "LOST"))
                CALVELIA.SELNOTIX.Messanging.SendSMS("+4512345678", "LOST", True)
            Finally
                Settings("DataBaseServer") = "127.0.0.1," & SqlServer.Port
            End Try
        End Sub
    End Class
End Namespace
