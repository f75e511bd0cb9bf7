' Runs the crew-briefing data access, user login and border connection code against real databases
' created for the test run. The crew-briefing database is built on first use through the Lazy
' field and is shared by every test in the class, so rows one test adds remain for the others.
' Code under test finds it through the connection string under HKLM
' SOFTWARE\SELNOTIX\ServerStrings, which UseCrewBriefing must write before any DataBase, CBUser or
' Validation call. The BLOB and border tests create databases of their own.
Imports System.Data
Imports ASConfiguration
Imports Microsoft.Win32
Imports SelnoTix.VB.Tests.SqlServerStandIn

Namespace CrewBriefingSql
    ' Crew-briefing SQL and border connection against the SQL Server stand-in: a crew-briefing database made from 005's schema script with its
    ' procedures, a few companies, users and flights. The back-end connection strings are the machine's
    ' ServerStrings (HKLM SOFTWARE\SELNOTIX\ServerStrings), pointed at the stand-in.
    Public Class CrewBriefingSqlTests
        Private Const Vendor As String = "SOFTWARE\SELNOTIX"
        ''' <summary>
        ''' Lazy runs the schema script and the inserts only once, however many tests ask for the
        ''' database.
        ''' </summary>
        Private Shared ReadOnly s_Database As New Lazy(Of String)(AddressOf CreateDatabase)

        Private Shared Function CreateDatabase() As String
            Dim db = SqlServer.NewDatabase("CrewBriefing", "005_SelnoTixLegacy/database/CrewBriefing.sql")
            Dim company = "INSERT INTO Company (PPSName, ThreeLetterICAOIdentifier, CompanyVirtDirRedirection, CBAccountValidity) VALUES (@PPSName, @ICAO, @Dir, @Validity)"
            ' The four validity timestamps, as yyyyMMddHHmm text, give the four company outcomes
            ' Validate is tested for: LONDON AIR open, OLD AIR closed, LATE AIR timed out and NEXT
            ' AIR valid.
            SqlServer.Execute(db, company, "@PPSName", "LONDON AIR", "@ICAO", "LON", "@Dir", "/london", "@Validity", "999999999999")
            SqlServer.Execute(db, company, "@PPSName", "OLD AIR", "@ICAO", "OLD", "@Dir", "/old", "@Validity", "000000000000")
            SqlServer.Execute(db, company, "@PPSName", "LATE AIR", "@ICAO", "LAT", "@Dir", "/late", "@Validity", "202001010000")
            ' Derived from the clock so NEXT AIR stays valid for a year from whenever the tests
            ' run.
            SqlServer.Execute(db, company, "@PPSName", "NEXT AIR", "@ICAO", "NXT", "@Dir", "/next", "@Validity", Now.AddYears(1).ToString("yyyyMMddHHmm"))
            Dim user = "INSERT INTO CBUser (UserName, PPSName, Password, Code, AdminRights, Active, FirstName, SearchRights, WriteMsgRights) VALUES (@UserName, @PPSName, @Password, @Code, @Admin, @Active, @FirstName, @Search, @Write)"
            ' ANNA's password Pw1 differs in case from the PW1 the login test passes. Her
            ' SearchRights is stored as null, yet the test expects it to read back as true.
            SqlServer.Execute(db, user, "@UserName", "ANNA", "@PPSName", "LONDON AIR", "@Password", "Pw1", "@Code", "A1B2", "@Admin", True, "@Active", True, "@FirstName", "Anna", "@Search", Nothing, "@Write", False)
            ' BOB is inactive, and his code C3 is the one CheckCode must refuse for ANNA.
            SqlServer.Execute(db, user, "@UserName", "BOB", "@PPSName", "LONDON AIR", "@Password", "pw2", "@Code", "C3", "@Admin", False, "@Active", False, "@FirstName", "Bob", "@Search", True, "@Write", True)
            SqlServer.Execute(db, user, "@UserName", "CARL", "@PPSName", "OLD AIR", "@Password", "pw3", "@Code", "D4", "@Admin", False, "@Active", True, "@FirstName", "Carl", "@Search", True, "@Write", True)
            SqlServer.Execute(db, user, "@UserName", "DORA", "@PPSName", "LATE AIR", "@Password", "pw4", "@Code", "E5", "@Admin", False, "@Active", True, "@FirstName", "Dora", "@Search", True, "@Write", True)
            SqlServer.Execute(db, user, "@UserName", "EMIL", "@PPSName", "NEXT AIR", "@Password", "pw5", "@Code", "F6", "@Admin", False, "@Active", True, "@FirstName", "Emil", "@Search", True, "@Write", True)
            ' The apostrophe in O'NEIL checks that the name reaches the lookup intact.
            SqlServer.Execute(db, user, "@UserName", "O'NEIL", "@PPSName", "LONDON AIR", "@Password", "pw6", "@Code", "G7", "@Admin", False, "@Active", True, "@FirstName", "Sean", "@Search", True, "@Write", True)
            ' Flights 101 and 102 exist and 999 does not, which the alive check relies on; only
            ' flight 101 gets crew.
            For Each id In {101, 102}
                SqlServer.Execute(db, "INSERT INTO Flight (IDInt, FlightID, PPSName) VALUES (@Id, @FlightID, 'LONDON AIR')", "@Id", id, "@FlightID", "LON" & id)
            Next
            For Each crew In {"JD", "AB"}
                SqlServer.Execute(db, "INSERT INTO FlightCrew (FlightIDInt, CrewCode) VALUES (@Id, @Crew)", "@Id", 101, "@Crew", crew)
            Next
            Return db
        End Function

        ' The crew-briefing connection string as the back-end server keeps it.
        Private Shared Function UseCrewBriefing() As String
            ' Written on every call, so no test depends on which one ran first.
            Dim connection = SqlServer.ConnectionString(s_Database.Value)
            Registry.LocalMachine.CreateSubKey(Vendor & "\ServerStrings").SetValue("CONNECT_CB", connection)
            Return connection
        End Function

        ' The connection string comes from the machine's server strings; the crew codes of a flight come
        ' from as_WebCB_GetCrewCodesForFlight.
        <Fact>
        Public Sub CrewCodesOfAFlightComeFromTheCrewBriefingDatabase()
            Dim connection = UseCrewBriefing()
            ' DataBase.SqlConnStr is expected to return exactly the registry value.
            Assert.Equal(connection, DataBase.SqlConnStr(DataBases.crewbriefing))

            ' The crew codes were inserted as JD then AB but are expected as AB then JD, so the
            ' order comes from the procedure, not from insertion. An unknown flight gives an empty
            ' result, not an error.
            Assert.Equal(New Object() {"AB", "JD"}, DataBase.GetCrewCodesForFlight(101).ToArray())
            Assert.Empty(DataBase.GetCrewCodesForFlight(999))
        End Sub

        ' A flight's messages are collected from its flight id, crew codes, airports, TOA and aircraft through
        ' as_PdfMaker_GetMsgsToRecipient/GetMsgRecord: each message once, expired ones and other companies' left out;
        ' a message with remarks marks the caller's first row important.
        <Fact>
        Public Sub FlightRelatedMessagesAreCollectedOnce()
            UseCrewBriefing()
            Dim db = s_Database.Value
            ' Every message starts at the same ValidFrom, so ValidTo alone decides expiry. Remarks
            ' is empty except on the de-icing message.
            Dim message = "INSERT INTO CBMessage (MsgID, PPSName, Sender, Subject, MsgText, ValidFrom, ValidTo, Remarks) VALUES (@Id, @PPSName, 'OPS', @Subject, 'TEXT', '202001010000', @To, @Remarks)"
            Dim recipient = "INSERT INTO CBMessageRecipient (MsgID, RecipCat, MsgRecipient) VALUES (@Id, @Cat, @Recipient)"
            ' Fresh GUIDs keep these rows apart from rows added by any other test on the shared
            ' database.
            Dim crewNotice = Guid.NewGuid(), deIcing = Guid.NewGuid(), expired = Guid.NewGuid(), otherCompany = Guid.NewGuid()
            SqlServer.Execute(db, message, "@Id", crewNotice, "@PPSName", "LONDON AIR", "@Subject", "CREW NOTICE", "@To", "999912312359", "@Remarks", "")
            SqlServer.Execute(db, message, "@Id", deIcing, "@PPSName", "LONDON AIR", "@Subject", "DE-ICING", "@To", "999912312359", "@Remarks", "CHECK FLUID")
            SqlServer.Execute(db, message, "@Id", expired, "@PPSName", "LONDON AIR", "@Subject", "OLD", "@To", "202001020000", "@Remarks", "")
            SqlServer.Execute(db, message, "@Id", otherCompany, "@PPSName", "OLD AIR", "@Subject", "OTHER", "@To", "999912312359", "@Remarks", "")
            ' The crew notice matches twice, by crew JD and by departure EKCH, yet must be
            ' collected once. The OLD AIR message matches EKCH but belongs to another company. The
            ' expired one matches flight LON101, but its ValidTo is past.
            SqlServer.Execute(db, recipient, "@Id", crewNotice, "@Cat", "Crew", "@Recipient", "JD")
            SqlServer.Execute(db, recipient, "@Id", crewNotice, "@Cat", "DepICAO", "@Recipient", "EKCH")
            SqlServer.Execute(db, recipient, "@Id", otherCompany, "@Cat", "DepICAO", "@Recipient", "EKCH")
            SqlServer.Execute(db, recipient, "@Id", deIcing, "@Cat", "DestICAO", "@Recipient", "ENGM")
            SqlServer.Execute(db, recipient, "@Id", expired, "@Cat", "FlightID", "@Recipient", "LON101")

            Dim found As New DataSet
            ' The assertions read this table's columns by position, so it needs at least eleven;
            ' column 9 holds the remarks or the Important mark.
            Dim table = found.Tables.Add("dtFlightRelatedMsgsFound")
            For i = 0 To 10
                table.Columns.Add("C" & i)
            Next
            ' A blank row stands in for the caller's own first row, which the de-icing message's
            ' remarks should mark Important.
            table.Rows.Add(Enumerable.Repeat("", 11).ToArray())
            Dim ids As New ArrayList

            DataBase.GetAnyFlightRelatedMessages("LONDON AIR", "LON101", "JD AB", "EKCH", "ENGM", "", "OY-ABC", found, ids, False, 101, True)

            ' Message ids come back as strings, crew notice before de-icing; the expired and
            ' other-company messages are absent.
            Assert.Equal(New Object() {crewNotice.ToString(), deIcing.ToString()}, ids.ToArray())
            ' The result is the blank row plus one row per message. Row 1 carries flight id,
            ' sender, subject, text, ValidFrom and ValidTo in columns 1, 3, 4, 5, 7 and 8.
            Assert.Equal(3, table.Rows.Count)
            Assert.Equal("Important", table.Rows(0)(9))
            Assert.Equal({"LON101", "OPS", "CREW NOTICE", "TEXT", "202001010000", "999912312359"}, {table.Rows(1)(1), table.Rows(1)(3), table.Rows(1)(4), table.Rows(1)(5), table.Rows(1)(7), table.Rows(1)(8)})
            Assert.Equal("CHECK FLUID", table.Rows(2)(9))
        End Sub

        ' A BLOB column is read in chunks into a stream (the customer logo of AS_DB's PPSCustomers, as 016 reads
        ' it); no row gives an empty stream.
        <Fact>
        Public Sub BlobIsReadAsStream()
            ' A separate AS_DB built from 016's schema, registered under CONNECT_AS_DB so
            ' DataBases.AS_DB resolves to it.
            Dim asDb = SqlServer.NewDatabase("AS_DB", "016_SELNOTIX/src/Schema.sql")
            Registry.LocalMachine.CreateSubKey(Vendor & "\ServerStrings").SetValue("CONNECT_AS_DB", SqlServer.ConnectionString(asDb))
            ' The bytes 0 to 249 are all distinct, so any byte lost, repeated or reordered by the
            ' chunked read fails the comparison.
            Dim logo = Enumerable.Range(0, 250).Select(Function(i) CByte(i)).ToArray()
            SqlServer.Execute(asDb, "INSERT INTO PPSCustomers (PPSName, LogoFile) VALUES (@Name, @Logo)", "@Name", "LONDON AIR", "@Logo", logo)

            ' The filter is passed as raw SQL text. A filter that matches no row should yield a
            ' zero-length stream rather than Nothing.
            Assert.Equal(logo, DataBase.GetBLOBAsStream(DataBases.AS_DB, "PPSCustomers", "LogoFile", "PPSName = 'LONDON AIR'").ToArray())
            Assert.Equal(0, DataBase.GetBLOBAsStream(DataBases.AS_DB, "PPSCustomers", "LogoFile", "PPSName = 'NOBODY'").Length)
        End Sub

        ' A user's login data are loaded by as_CBUser_GetData and the password is checked without case.
        <Fact>
        Public Sub UserIsLoadedAndValidated()
            UseCrewBriefing()
            ' The name is expected to be upper-cased before lookup, so anna loads ANNA.
            Dim user As New CBUser("anna")

            Assert.Equal("ANNA", user.UserName)
            Assert.Equal("LONDON AIR", user.PPSName)
            Assert.Equal("LON", user.ThreeLetterICAOCode)
            Assert.True(user.UserAdminRights)
            Assert.True(user.SearchRights)
            Assert.False(user.WriteMsgRights)
            ' PW1 matches the stored Pw1 despite the case difference; pw2, BOB's password, fails
            ' for ANNA.
            Assert.Equal(CBUser.UserStatus.VALID, user.Validate("PW1"))
            Assert.Equal(CBUser.UserStatus.USER_PASSWORD_INVALID, user.Validate("pw2"))
        End Sub

        ' The account and company rules of Validate, and an unknown user.
        <Fact>
        Public Sub ValidateRefusesInactiveUsersAndClosedOrTimedOutCompanies()
            UseCrewBriefing()
            Assert.Equal(CBUser.UserStatus.USER_ACCOUNT_INACTIVE, New CBUser("bob").Validate("pw2"))
            Assert.Equal(CBUser.UserStatus.COMPANY_ACCOUNT_CLOSED, New CBUser("carl").Validate("pw3"))
            Assert.Equal(CBUser.UserStatus.COMPANY_ACCOUNT_TIMEOUT, New CBUser("dora").Validate("pw4"))
            Assert.Equal(CBUser.UserStatus.VALID, New CBUser("emil").Validate("pw5"))
            ' An unknown user makes the constructor throw, with the upper-cased name in the
            ' message.
            Dim unknown = Assert.Throws(Of Exception)(Function() New CBUser("nobody"))
            Assert.Contains("NOBODY", unknown.Message)
        End Sub

        ' A user name with an apostrophe is looked up as it is written.
        <Fact>
        Public Sub UserWithAnApostropheIsLoaded()
            UseCrewBriefing()
            Dim user As New CBUser("o'neil")

            Assert.Equal("O'NEIL", user.UserName)
            Assert.Equal(CBUser.UserStatus.VALID, user.Validate("pw6"))
        End Sub

        ' Codes are handed out for name and password and checked against the name.
        <Fact>
        Public Sub CodesAreHandedOutAndChecked()
            UseCrewBriefing()
            ' CBUser.GetCode and Validation.GetCode both hand out ANNA's code whatever the case of
            ' the name; a wrong password gives Nothing.
            Assert.Equal("A1B2", CBUser.GetCode("anna", "Pw1"))
            Assert.Equal("A1B2", Validation.GetCode("ANNA", "Pw1"))
            Assert.Null(Validation.GetCode("anna", "wrong"))
            ' CheckCode answers with the user's company name when the code is the user's own, and
            ' with Nothing for another user's code.
            Assert.Equal("LONDON AIR", Validation.CheckCode("anna", "A1B2"))
            Assert.Null(Validation.CheckCode("anna", "C3"))
        End Sub

        ' A validation id is written once and accepted once; flights are alive only when all ids are found.
        <Fact>
        Public Sub ValidationIdsAreGoodOnceAndFlightRecordsAreChecked()
            UseCrewBriefing()
            Dim id = Guid.NewGuid()
            ' The written id is accepted the first time and refused after that; a string that is
            ' not a GUID is refused as well.
            Assert.True(Validation.WriteIDToDb(id, "anna"))
            Assert.True(Validation.ValidateURLRequest(id.ToString()))
            Assert.False(Validation.ValidateURLRequest(id.ToString()))
            Assert.False(Validation.ValidateURLRequest("short"))

            ' Flight ids are joined by dashes, and a single missing id, 999, makes the whole check
            ' false.
            Assert.True(Validation.FlightRecordsStillAliveCheck("101-102"))
            Assert.False(Validation.FlightRecordsStillAliveCheck("101-999"))
        End Sub

        ' The border connection of the installed border data set opens on the stand-in, and
        ' clsSQLConnection runs parameterised SQL on it.
        <Fact>
        Public Sub BorderConnectionComesFromTheInstalledBorderDataSet()
            ' A database with no schema script; the test creates its only table itself.
            Dim border = SqlServer.NewDatabase("Border")
            SqlServer.Execute(border, "CREATE TABLE BorderCheck (Name nvarchar(20), Width int)")
            ' A unique folder under the temp directory holds the installed shared data and is
            ' removed in Finally even if an assertion fails.
            Dim sharedData = Path.Combine(Path.GetTempPath(), "p005", Guid.NewGuid().ToString("N"))
            Try
                FastroutingSharedData.Installation.Install(sharedData, SqlServer.ConnectionString(border))
                ' Passing Now selects the border data set valid at test time, which is the one
                ' just installed.
                Dim dataSet = EApplication.GenericInstance.ApplicationSettings.GetInstalledBorderData().GetMostRecentValidBorderDataSet(Now)

                ' Using disposes the connection wrapper once the checks are done.
                Using connection = MSQLConnectionManager.Instance().GetBorderSQLConnection(dataSet)
                    Assert.Equal(ConnectionState.Open, connection.SQLConn.State)
                    connection.AddParameter(ParameterDirection.Input, "@Name", "World")
                    ' This parameter names its SqlDbType; the @Name parameter above leaves the
                    ' type to its value.
                    connection.AddParameter(ParameterDirection.Input, "@Width", SqlDbType.Int, 360)
                    ' The insert should report one row. The select then relies on @Name still
                    ' being attached to find the row.
                    Assert.Equal(1, connection.ExecuteNonQuery("INSERT INTO BorderCheck (Name, Width) VALUES (@Name, @Width)"))
                    Assert.Equal(360, connection.ExecuteScalar("SELECT Width FROM BorderCheck WHERE Name = @Name"))
                End Using
            Finally
                FastroutingSharedData.Installation.Remove(sharedData)
            End Try
        End Sub
    End Class
End Namespace
