Imports System.Xml
Imports SelnoTix.VB.Tests.SqlServerStandIn
Imports ValneMex

Namespace ValneMexTests
    ' 085 on the SQL Server stand-in: RIF.DAT names this machine's server, the setting SqlConnectionString
    ' is pointed (in memory only) at the stand-in with a SQL login to PULSAR, the database that 085's
    ' unqualified names mean, and a new limits form takes both. PULSAR and FPCLIENT hold 085's schema.
    <Collection("ValneMex")>
    Public Class ValneMexDatabaseTests
        Implements IDisposable

        Private Shared ReadOnly s_Loaded As New Lazy(Of Boolean)(
            Function()
                SqlServer.LoadDatabase("PULSAR", "085_ValneMex/database/PULSAR.sql")
                SqlServer.LoadDatabase("FPCLIENT", "085_ValneMex/database/FPCLIENT.sql")
                Return True
            End Function)

        Private ReadOnly m_Given As Object
        Private ReadOnly m_Form As frmMain = basMain.fMain

        Public Sub New()
            Display.Ensure()
            Assert.True(s_Loaded.Value)
            ValneMexTests.WriteInverted("RIF.DAT", ChrW(&H15) & ChrW(&H16) & "127.0.0.1" & ChrW(&H18) & "1")
            m_Given = ValneMex.My.MySettings.Default("SqlConnectionString")
            ValneMex.My.MySettings.Default("SqlConnectionString") = "Server={0}," & SqlServer.Port & ";Initial Catalog=PULSAR;User ID=standin;Password=standin;Connection Timeout=5"
            basMain.fMain = New frmMain
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ValneMex.My.MySettings.Default("SqlConnectionString") = m_Given
            basMain.fMain = m_Form
            IO.File.Delete(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "RIF.DAT"))
        End Sub

        Private Const Flight As String = "<ATCCode>X1</ATCCode><TrkNum>LH400</TrkNum><FltDate>20261215</FltDate><EtopStartTime>1200</EtopStartTime>" &
            "<Ac>A320</Ac><EngType>CFM</EngType><Orig>EDDF</Orig><Dest>KJFK</Dest><TOLDW>70000</TOLDW><DestLDW>62000</DestLDW><MFPTOW>73500</MFPTOW>" &
            "<MaxTakeoffWt>73500</MaxTakeoffWt><TaxiFuel>200</TaxiFuel><TripFuel>5000</TripFuel><MinTotalFuel>6000</MinTotalFuel><MaxTotalFuel>18000</MaxTotalFuel>"

        ' An outbound release is taken by the engine, and its NewARDataStatus reply goes into the
        ' event-log row of the request's sequence number.
        <Fact>
        Public Sub OutboundReleaseReplyIsWrittenToItsEventLogRow()
            SqlServer.Execute("PULSAR", "INSERT INTO tblEventLog (SEQ) VALUES (@Seq)", "@Seq", 41)
            basMain.TcpAfterReceive("<ReleaseData Seq=""41""><NewARData Version=""1"" Direction=""Outbound"" RequestID=""rq41"">" & Flight & "<Jet>DABCD</Jet></NewARData></ReleaseData>", New clsTcpData)
            Dim reply = ValneMexTests.Xml(CStr(SqlServer.Scalar("PULSAR", "SELECT EventReply FROM tblEventLog WHERE SEQ = @Seq", "@Seq", 41))).DocumentElement
            Assert.Equal("NewARDataStatus", reply.Name)
            Assert.Equal("rq41", reply.GetAttribute("RequestID"))
            Assert.Equal("1", reply.GetAttribute("status"))
            Assert.Equal(Environment.MachineName, SqlServer.Scalar("PULSAR", "SELECT MachineName FROM tblEventLog WHERE SEQ = @Seq", "@Seq", 41))
        End Sub

        ' A release-sent report (as the COM interface takes it) marks the release of its serial
        ' through the procedure [PULSAR].[dbo].[ReleaseSentIn], and is answered ok with its job id.
        <Fact>
        Public Sub ReleaseSentInMarksTheRelease()
            SqlServer.Execute("PULSAR", "INSERT INTO tblRelease (SerialTo) VALUES (@Serial)", "@Serial", 9001)
            Dim reply = ValneMexTests.Xml(New AdInterface().Execute("<ReleaseSent msgNumber=""42""><pdtg tid=""t42""/><TagValid>Y</TagValid><SerialTo>9001</SerialTo></ReleaseSent>")).DocumentElement
            Assert.Equal("t42", reply.GetAttribute("tid"))
            Assert.Equal("ok", reply.GetAttribute("result"))
            Assert.Equal("Y", SqlServer.Scalar("PULSAR", "SELECT TagValid FROM tblRelease WHERE SerialTo = @Serial", "@Serial", 9001))
        End Sub

        ' Release data error paths: an inbound release without its aircraft is not submitted, and its reply names
        ' the missing field; a release-sent report for a serial that no release has is answered with
        ' the system error of the procedure.
        <Fact>
        Public Sub IncompleteReleaseAndUnknownSerialAreRefused()
            basMain.xmlRequest = ValneMexTests.Xml("<ReleaseData><NewARData Version=""1"" RequestID=""rq43"">" & Flight & "</NewARData></ReleaseData>")
            Dim reply = ValneMexTests.Xml(basMain.fMain.ReleaseDataIn()).DocumentElement
            Assert.Equal("6", reply.GetAttribute("status"))
            Assert.Equal("Invalid Data: Missing Parameters Jet", reply.InnerText)

            basMain.xmlRequest = ValneMexTests.Xml("<SentData><pdtg tid=""t44""/><TagValid>Y</TagValid><SerialTo>9044</SerialTo></SentData>")
            Dim sent = ValneMexTests.Xml(basMain.fMain.ReleaseSentIn()).DocumentElement
            Assert.Equal(CStr(CInt(EagleInteropServices.ErrCodes.System)), sent.GetAttribute("result"))
            Assert.Equal("Internal error executing stored procedure/function.", sent.InnerText)
        End Sub

        ' The custsettings row of the operator code gives the functions that its limits screens
        ' allow (COM interface: OptT, OptL, OptR; TCP: UseMrtw, UseMrlw, UseEnroute); another code has none.
        <Fact>
        Public Sub CustomerSettingsAreReadForTheOperator()
            SqlServer.Execute("PULSAR", "INSERT INTO custsettings (Operator, OptT, OptL, OptR, UseMrtw, UseMrlw, UseEnroute) VALUES ('ZZQ', 'N', 'Y', 'Y', 'N', 'Y', 'N')")
            Dim servers As New List(Of String) From {"127.0.0.1"}
            Dim row As DataRow = basMain.fMain.GetCustSettings("ZZQ", servers)
            Assert.Equal({"N", "Y", "Y", "N", "Y", "N"}, {"OptT", "OptL", "OptR", "UseMrtw", "UseMrlw", "UseEnroute"}.Select(Function(c) CStr(row(c))).ToArray())
            Assert.Null(basMain.fMain.GetCustSettings("ZZR", servers))
        End Sub

        ' A combined request of the RSFC flight manager leaves its results in PgmState under the
        ' request's sequence number.
        <Fact>
        Public Sub RsfcCombinedResultIsKeptInPgmState()
            basMain.TcpAfterReceive("<TakeoffLandingData Seq=""52""><FUM SeqNbr=""78"" Source=""rsfc""><LFS><inputs seq=""2""/><arr>EDDM</arr><mlw>64000</mlw></LFS></FUM></TakeoffLandingData>", New clsTcpData)
            Dim kept = ValneMexTests.Xml(CStr(SqlServer.Scalar("PULSAR", "SELECT content FROM PgmState WHERE SEQ = @Seq", "@Seq", 52)))
            Assert.Equal("78", kept.DocumentElement.GetAttribute("SeqNbr"))
            Assert.Equal("64000", kept.GetElementsByTagName("mrlw")(0).InnerText)
        End Sub

        ' An unattended report request is answered into its oew_queue row, with the machine that
        ' answered it.
        <Fact>
        Public Sub UnattendedReportIsWrittenToItsQueueRow()
            SqlServer.Execute("PULSAR", "INSERT INTO oew_queue (SEQ) VALUES (@Seq)", "@Seq", 53)
            basMain.TcpAfterReceive("<RetrieveReport Seq=""53""><report id=""r53"" unattended=""true""><acftType>B748</acftType><dbOwner>42</dbOwner></report></RetrieveReport>", New clsTcpData)
            Assert.Equal("r53", ValneMexTests.Xml(CStr(SqlServer.Scalar("PULSAR", "SELECT result FROM oew_queue WHERE SEQ = @Seq", "@Seq", 53))).DocumentElement.GetAttribute("id"))
            Assert.Equal(Environment.MachineName, SqlServer.Scalar("PULSAR", "SELECT ResultComputerHost FROM oew_queue WHERE SEQ = @Seq", "@Seq", 53))
        End Sub

        ' A command passes an unreachable server over to the one that answers; a command, text or command
        ' object, that then fails there (its second statement breaks a NOT NULL column) is not run again by
        ' failover: its first row is written once. After it and a failed look-up the server stays active
        ' and the error is not "All servers are down".
        <Fact>
        Public Sub FailedCommandIsNotRunAgainOnFailover()
            Dim sql As New clsSql(New List(Of String) From {"127.0.0.9", "127.0.0.1"})
            Dim text = "INSERT INTO AircraftCodes (aircraft_code, configuration, airframe) VALUES ('Q97', 'B737', 'A320'); INSERT INTO tblEventLog (SEQ) VALUES (NULL)"
            Assert.Equal(1, sql.RunCommand("INSERT INTO tblEventLog (SEQ) VALUES (97)"))
            Assert.Equal(0, sql.RunCommand(text))
            Assert.Equal(0, sql.RunCommand(New SqlClient.SqlCommand(text.Replace("Q97", "Q100"))))
            Assert.Equal(2, CInt(SqlServer.Scalar("PULSAR", "SELECT COUNT(*) FROM AircraftCodes WHERE aircraft_code IN ('Q97', 'Q100')")))
            Assert.Equal(String.Empty, sql.GetColumn("SELECT WeightType FROM NoSuchTable"))
            Assert.False(sql.AllServersDown)
            Assert.Equal("127.0.0.1", sql.ActiveServer(False))
        End Sub

        Private Shared Function Takeoff(ByVal atcCode As String, ByVal spec As String) As XmlDocument
            Dim result As String = String.Empty
            Assert.True(basMain.fMain.TCalcIn("<TakeoffData><inputs org=""FRA"" seq=""21"" modus=""0"" acfttype=""" & spec & """/><atccode>" & atcCode & "</atccode><system>b737</system>" &
                "<flight>LH1</flight><dof>20261215</dof><std>1200</std><dep>EDDF</dep><acreg>DABCD</acreg><accode>A320</accode><engine>CFM</engine><rwy>25C</rwy>" &
                "<wthr><unit><unit_out type=""dir"">T</unit_out><unit_out type=""press"">HPA</unit_out><unit_out type=""speed"">KT</unit_out><unit_out type=""temp"">C</unit_out>" &
                "<unit_out type=""weight"">KG</unit_out></unit><date>20261215</date><time>1200</time><temp>15</temp><wd>250</wd><ws>20</ws><qh>1013</qh><tow>70000</tow></wthr></TakeoffData>", result))
            Return ValneMexTests.Xml(result)
        End Function

        ' The operator's AircraftCodes rows give the configuration's units (weight by aircraft,
        ' speed by origin): the engine gets the wind in m/s, the reply gives it back in knots, and a
        ' spec version above 11 adds the units block.
        <Fact>
        Public Sub AircraftCodesGiveTheEngineUnits()
            SqlServer.Execute("PULSAR", "INSERT INTO AircraftCodes (aircraft_code, configuration, airframe, engine, aircraft, WeightType) VALUES ('X1', 'B737', 'A320', 'CFM', 'DABCD', 2)")
            SqlServer.Execute("PULSAR", "INSERT INTO AircraftCodes (aircraft_code, configuration, airframe, speed_code) VALUES ('X1', 'B737', 'EDDF', 2)")
            Dim reply = Takeoff("X1", "12")
            Assert.Equal("19", reply.GetElementsByTagName("ws")(0).InnerText)
            Assert.Equal(1, reply.GetElementsByTagName("Units").Count)
        End Sub

        ' Unit rules: an operator without AircraftCodes rows keeps the request's units, and a spec
        ' version of 11 or less gets no units block.
        <Fact>
        Public Sub WithoutAircraftCodesTheRequestUnitsStand()
            Dim reply = Takeoff("Z9", "11")
            Assert.Equal("20", reply.GetElementsByTagName("ws")(0).InnerText)
            Assert.Equal(0, reply.GetElementsByTagName("Units").Count)
        End Sub

        ' An en-route request in kilograms for an aircraft that the database keeps in pounds reaches
        ' the engine with its weights in pounds and its weight unit saying so.
        <Fact>
        Public Sub EnrouteWeightsReachTheEngineInTheDatabaseUnit()
            SqlServer.Execute("PULSAR", "INSERT INTO AircraftCodes (aircraft_code, configuration, airframe, engine, aircraft, WeightType) VALUES ('X7', 'B737', 'A320', 'CFM', 'DABCD', 2)")
            IO.Directory.CreateDirectory(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "PELVAREX", "bin"))
            ValneMexTests.WriteInverted(IO.Path.Combine("PELVAREX", "bin", "pelvarex.sys"), "sciman1@127.0.0.1?1")
            Try
                basMain.xmlRequest = ValneMexTests.Xml("<PelvaRexRequest briefingpackageid=""bp7"" unitType=""FUEL5""><atc>X7</atc><System>b737</System><ACid>DABCD</ACid>" &
                    "<ACTYP>A320</ACTYP><ENGTYP>CFM</ENGTYP><UNITS><UNIT unitType=""WeightUnit"">KG</UNIT></UNITS><ZFW>1000</ZFW><TankerFuels/></PelvaRexRequest>")
                basMain.fMain.ECalcIn_13()
                Assert.Equal(2204.62, CDbl(basMain.xmlRequest.GetElementsByTagName("ZFW")(0).InnerText), 2)
                Assert.Equal("LB", basMain.xmlRequest.GetElementsByTagName("UNIT")(0).InnerText)
            Finally
                IO.Directory.Delete(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "PELVAREX"), True)
            End Try
        End Sub

        ' With the MEL/CDL option 12 of ATRIFA.dat, a takeoff request of revision 16 or later has
        ' its MEL items named "M" + item + original category, its CDL items "C" + item + category.
        <Fact>
        Public Sub MelCdlItemsAreNamedByTheOption()
            ValneMexTests.WriteInverted("ATRIFA.dat", "MELCDL=12")
            Try
                basMain.LoadRIF(False)
                basMain.TcpAfterReceive("<TakeoffData RevMaj=""16""><inputs acfttype=""13""/><TCALC_REQ_IN SW=""16""/>" &
                    "<Mel><M MEL=""21-31-01"" CURRENT_CAT=""B""/></Mel><ConfigDeviation><C MEL=""52-1"" CURRENT_CAT=""A""/></ConfigDeviation></TakeoffData>", New clsTcpData)
                Assert.Equal("M21-31-01 B", basMain.xmlRequest.GetElementsByTagName("M")(0).InnerText)
                Assert.Equal("C52-1 A", basMain.xmlRequest.GetElementsByTagName("C")(0).InnerText)
            Finally
                basMain.MelCdlSourceOption = String.Empty
                IO.File.Delete(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ATRIFA.dat"))
            End Try
        End Sub
    End Class
End Namespace
