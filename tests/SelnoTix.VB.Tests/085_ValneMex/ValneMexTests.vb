Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Xml
Imports System.Xml.Linq
Imports SelnoTix.VB.Tests.SuitePrograms
Imports ValneMex

Namespace ValneMexTests
    ' The performance front end as its start joins it: requests reach basMain.TcpAfterReceive over
    ' the TCP listener, which hands them to the one limits form; the engine is the stand-in of
    ' stubs/AdEagleInterop.
    <Collection("ValneMex")>
    Public Class ValneMexTests
        Public Sub New()
            Display.Ensure()
        End Sub

        Friend Shared Function Xml(ByVal text As String) As XmlDocument
            Dim doc As New XmlDocument
            doc.LoadXml(text)
            Return doc
        End Function

        ' As the program runs on its own (basStart, stand-alone): over its TCP port a
        ' request before Init is refused with its RequestId; a processed Init is answered on its
        ' connection, which then takes a landing request and gets its result.
        <Fact>
        Public Sub ProgramOnItsOwnRefusesRequestsBeforeInitAndAnswersAfter()
            Dim free As New TcpListener(IPAddress.Loopback, 0)
            free.Start()
            Dim port As Integer = CType(free.LocalEndpoint, IPEndPoint).Port
            free.Stop()
            Using run As New ProgramRun("085_ValneMex", "ValneMex.exe")
                ' Its settings on a free port (configSections first, so without the run's appSettings).
                Dim config = XDocument.Load(run.Exe & ".config")
                config.Root.Element("appSettings").Remove()
                config.Descendants("setting").Single(Function(s) s.@name = "ServerPort").Element("value").Value = CStr(port)
                config.Save(run.Exe & ".config")
                Using program = run.Start("mono", """" & run.Exe & """")
                    Try
                        Assert.Equal("<TakeoffData Seq=""Req"" RequestId=""r9""><Text>Duplicate Acceptance requests are not allowed.</Text></TakeoffData>",
                                     Exchange(port, "<TakeoffData Seq=""4"" RequestId=""r9""/>")(0))
                        Dim replies = Exchange(port, "<Init lane=""L1"" downstream=""9""/>", "<LandingData Seq=""7""><inputs seq=""7""/><arr>EDDF</arr><mlw>64500</mlw></LandingData>")
                        Assert.Equal("Processed", Xml(replies(0)).DocumentElement.GetAttribute("Status"))
                        Assert.Equal("64500", Xml(replies(1)).GetElementsByTagName("mrlw")(0).InnerText)
                    Finally
                        If Not program.HasExited Then program.Kill()
                    End Try
                End Using
            End Using
        End Sub

        ' Sends the requests one after the other on one connection to the program's port (once it
        ' listens, within a minute) and gives the reply line of each.
        Private Shared Function Exchange(ByVal port As Integer, ByVal ParamArray requests As String()) As String()
            Dim until = Date.Now.AddSeconds(60)
            Dim client As TcpClient = Nothing
            Do
                Try
                    client = New TcpClient("127.0.0.1", port)
                Catch ex As SocketException When Date.Now < until
                    Threading.Thread.Sleep(500)
                End Try
            Loop While client Is Nothing
            Using client
                Dim stream = client.GetStream()
                Dim reader As New StreamReader(stream, Encoding.ASCII)
                Return requests.Select(Function(request)
                                           Dim bytes = Encoding.ASCII.GetBytes(request)
                                           stream.Write(bytes, 0, bytes.Length)
                                           Return reader.ReadLine()
                                       End Function).ToArray()
            End Using
        End Function

        ' Outside stand-alone mode the request is dispatched by its element: its Seq becomes
        ' SEQ and the landing calculation runs on it.
        <Fact>
        Public Sub RequestIsDispatchedByItsElement()
            basMain.TcpAfterReceive("<LandingData Seq=""12""><inputs seq=""12""/></LandingData>", New clsTcpData)
            Assert.Equal(12, basMain.SEQ)
            Assert.Equal("LandingData", basMain.xmlRequest.DocumentElement.Name)
        End Sub

        ' The byte-inverted ATRIFA.dat gives the database servers, the customer code and the
        ' active configuration.
        <Fact>
        Public Sub SettingsFileGivesServersCustomerAndConfiguration()
            WriteInverted("ATRIFA.dat", "DB2SERVERS,127.0.0.1,1;localhost,2" & vbCrLf & "CUST_CODE=ZZX" & vbCrLf & "ACTIVEPRF=B737")
            Try
                basMain.LoadRIF(False)
                Assert.Equal("ZZX", basMain.CurrentCustCode)
                Assert.Equal("B737", basMain.CurrentConfig)
            Finally
                IO.File.Delete(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ATRIFA.dat"))
            End Try
        End Sub

        ' Init rules: Init is processed with a lane and a downstream of 7 or more; without a lane it
        ' is incomplete, and a downstream below 7 reads as the database being down.
        <Fact>
        Public Sub InitAnswerFollowsLaneAndDownstream()
            basMain.xmlRequest = Xml("<Init lane=""L1"" downstream=""9""/>")
            Assert.Equal("Processed", Xml(basMain.fMain.InitIn()).DocumentElement.GetAttribute("Status"))
            basMain.xmlRequest = Xml("<Init downstream=""9""/>")
            Assert.Equal("IncompleteData", Xml(basMain.fMain.InitIn()).DocumentElement.GetAttribute("Status"))
            basMain.xmlRequest = Xml("<Init lane=""L1"" downstream=""5""/>")
            Assert.Equal("DatabaseError", Xml(basMain.fMain.InitIn()).DocumentElement.GetAttribute("Status"))
        End Sub


        ' Writes a settings file the way the program reads it: each byte is 255 less the character.
        Friend Shared Sub WriteInverted(ByVal name As String, ByVal text As String)
            Dim path As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), name)
            IO.File.WriteAllBytes(path, text.Select(Function(c) CByte(255 - AscW(c))).ToArray())
        End Sub


        ' A DisplayUI request opens the limits screen with its airports, each alternate in the
        ' row of its type, and the buttons its elements allow; Cancel closes it.
        <Fact>
        Public Sub DisplayUiOpensTheLimitsScreenForTheRequestAirports()
            ' Cancel is clicked once the screen shows, and again each second while it stays open. The wait ends after
            ' two minutes, so that the test fails, not hangs, when the screen never shows.
            Dim shown As Boolean = False
            Dim cancel As New Threading.Thread(
                Sub()
                    Dim giveUp = Now.AddMinutes(2)
                    Do While Now < giveUp
                        If basMain.fMain.Visible Then
                            shown = True
                            basMain.fMain.Invoke(Sub() basMain.fMain.btnCancel.PerformClick())
                            Threading.Thread.Sleep(1000)
                        ElseIf shown Then
                            Exit Do
                        Else
                            Threading.Thread.Sleep(100)
                        End If
                    Loop
                End Sub)
            cancel.Start()
            basMain.TcpAfterReceive("<DisplayUI Ver=""8""><CompanyCode>ZZX</CompanyCode><OriginApCode>eddf</OriginApCode><DestinationApCode>kjfk</DestinationApCode>" &
                "<LimitData><Airport><Airport AirportType=""TOL""><AirportTypeCode>EDDK</AirportTypeCode></Airport></Airport></LimitData><ReleaseData/></DisplayUI>", New clsTcpData)
            cancel.Join()
            Assert.True(shown, "The limits screen did not show")
            Assert.False(basMain.IsMainActive)
            Assert.Equal("EDDF", basMain.fMain.lblLimitApCodeOrigin.Text)
            Assert.Equal("KJFK", basMain.fMain.lblLimitApCodeDest.Text)
            Assert.Equal("EDDK", basMain.fMain.lblLimitApCodeToAlt.Text)
            Assert.True(basMain.fMain.btnTakeoff.Enabled)
            Assert.True(basMain.fMain.btnLanding.Enabled)
            Assert.False(basMain.fMain.btnEnroute.Enabled)
        End Sub

        ' A takeoff request goes to the engine with its origin and weight and gives the
        ' limiting takeoff weight (the unit lookups find no database and keep the request's units).
        <Fact>
        Public Sub TakeoffRequestGivesTheTakeoffLimit()
            WriteInverted("RIF.DAT", ChrW(&H15) & ChrW(&H16) & "127.0.0.1" & ChrW(&H18) & "1")
            Try
                Dim result As String = String.Empty
                Assert.True(basMain.fMain.TCalcIn("<TakeoffData><inputs org=""FRA"" seq=""11"" modus=""0"" acfttype=""5""/><atccode>X1</atccode><flight>LH1</flight>" &
                    "<dof>20261215</dof><std>1200</std><dep>EDDF</dep><acreg>DABCD</acreg><accode>A320</accode><engine>CFM</engine><rwy>25C</rwy>" &
                    "<wthr><date>20261215</date><time>1200</time><temp>15</temp><wd>250</wd><ws>10</ws><qh>1013</qh><tow>70000</tow></wthr></TakeoffData>", result))
                Dim doc = Xml(result)
                Assert.Equal("EDDF", doc.GetElementsByTagName("dep_code")(0).InnerText)
                Assert.Equal("70000", doc.GetElementsByTagName("mrtw")(0).InnerText)
            Finally
                IO.File.Delete(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "RIF.DAT"))
            End Try
        End Sub

        ' A landing request gives the limiting landing weight of its destination.
        <Fact>
        Public Sub LandingRequestGivesTheLandingLimit()
            Dim result As String = String.Empty
            Assert.True(basMain.fMain.LCalcIn("<LandingData><inputs seq=""7""/><arr>EDDF</arr><mlw>64500</mlw></LandingData>", result))
            Dim doc = Xml(result)
            Assert.Equal("7", doc.DocumentElement.GetAttribute("seq"))
            Assert.Equal("EDDF", doc.GetElementsByTagName("arr_code")(0).InnerText)
            Assert.Equal("64500", doc.GetElementsByTagName("mrlw")(0).InnerText)
        End Sub

        ' Landing error path: without a destination nothing is calculated and the reply names it.
        <Fact>
        Public Sub LandingRequestWithoutDestinationNamesIt()
            Dim result As String = String.Empty
            Assert.False(basMain.fMain.LCalcIn("<LandingData><inputs seq=""8""/><mlw>64500</mlw></LandingData>", result))
            Assert.Equal("Missing required element(s) : arr", Xml(result).GetElementsByTagName("errors")(0).InnerText)
        End Sub


        ' A combined request hands its landing part to the landing calculation and returns both
        ' under CalcInResults with the flight's sequence number.
        <Fact>
        Public Sub CombinedRequestReturnsTheLandingResultOfTheFlight()
            basMain.xmlRequest = Xml("<TakeoffLandingData><FUM SeqNbr=""77"" Source=""ops""><LFS><inputs seq=""2""/><arr>EDDM</arr><mlw>64000</mlw></LFS></FUM></TakeoffLandingData>")
            Dim doc = Xml(basMain.fMain.CalcIn())
            Assert.Equal("CalcInResults", doc.DocumentElement.Name)
            Assert.Equal("77", doc.DocumentElement.GetAttribute("SeqNbr"))
            Assert.Equal("64000", doc.GetElementsByTagName("mrlw")(0).InnerText)
        End Sub

        ' An en-route parameter request with the flight's data goes to the en-route engine and is
        ' answered with success; a missing element is named in the reply, with the code of a calculation
        ' that never ran (Init, 6).
        <Fact>
        Public Sub EnrouteParametersAreTakenOrTheMissingElementNamed()
            Dim folder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "PELVAREX", "bin")
            IO.Directory.CreateDirectory(folder)
            WriteInverted(IO.Path.Combine("PELVAREX", "bin", "pelvarex.sys"), "sciman1@127.0.0.1?1")
            Try
                Dim flight As String = "<atcCode>X1</atcCode><flightNum>LH1</flightNum><sdd>20261215</sdd><std>1200</std><apCodeOrigin>EDDF</apCodeOrigin>" &
                    "<aircraftID>DABYA</aircraftID><aircraftType>B748</aircraftType><engineType>GENX</engineType>"
                basMain.xmlRequest = Xml("<EnrouteParmData><fpcParms base64=""0"" echoResponse=""0"" version=""5"">" & flight & "<apCodeDest>KJFK</apCodeDest></fpcParms></EnrouteParmData>")
                Assert.Equal("success", Xml(basMain.fMain.EParmsIn()).DocumentElement.GetAttribute("code"))
                basMain.xmlRequest = Xml("<EnrouteParmData><fpcParms base64=""0"" echoResponse=""0"" version=""5"">" & flight & "</fpcParms></EnrouteParmData>")
                Dim reply = Xml(basMain.fMain.EParmsIn())
                Assert.Equal("6", reply.DocumentElement.GetAttribute("code"))
                Assert.Equal("Missing elements: apCodeDest", reply.GetElementsByTagName("Messages")(0).InnerText)
            Finally
                IO.Directory.Delete(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "PELVAREX"), True)
            End Try
        End Sub

        ' The echo attribute is optional; without it the default is used and the parameters are
        ' taken.
        <Fact>
        Public Sub EnrouteParametersWithoutEchoAttributeAreTaken()
            IO.Directory.CreateDirectory(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "PELVAREX", "bin"))
            WriteInverted(IO.Path.Combine("PELVAREX", "bin", "pelvarex.sys"), "sciman1@127.0.0.1?1")
            Try
                basMain.xmlRequest = Xml("<EnrouteParmData><fpcParms base64=""0"" version=""5""><atcCode>X1</atcCode><flightNum>LH1</flightNum><sdd>20261215</sdd>" &
                    "<std>1200</std><apCodeOrigin>EDDF</apCodeOrigin><aircraftID>DABYA</aircraftID><aircraftType>B748</aircraftType><engineType>GENX</engineType>" &
                    "<apCodeDest>KJFK</apCodeDest></fpcParms></EnrouteParmData>")
                Assert.Equal("success", Xml(basMain.fMain.EParmsIn()).DocumentElement.GetAttribute("code"))
            Finally
                IO.Directory.Delete(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "PELVAREX"), True)
            End Try
        End Sub

        ' Report error path: a report request without its aircraft type is answered with the report's
        ' id, the bad-parameter status and the reason, without a database lookup.
        <Fact>
        Public Sub ReportRequestWithoutAircraftTypeIsRefused()
            basMain.xmlRequest = Xml("<RetrieveReport><report id=""r7""/></RetrieveReport>")
            Dim reply = Xml(basMain.fMain.RetrieveReportIn())
            Assert.Equal("r7", reply.DocumentElement.GetAttribute("id"))
            Assert.Equal(CStr(CInt(EagleInteropServices.ErrCodes.BadParm)), reply.DocumentElement.GetAttribute("status"))
            Assert.NotEmpty(reply.GetElementsByTagName("summary")(0).InnerText)
        End Sub

        ' Report error path: a report request without its report element is answered with the
        ' bad-parameter status, not with success.
        <Fact>
        Public Sub ReportRequestWithoutReportElementIsNoSuccess()
            WriteInverted("RIF.DAT", ChrW(&H15) & ChrW(&H16) & "127.0.0.1" & ChrW(&H18) & "1")
            Try
                basMain.xmlRequest = Xml("<RetrieveReport/>")
                Assert.Equal(CStr(CInt(EagleInteropServices.ErrCodes.BadParm)), Xml(basMain.fMain.RetrieveReportIn()).DocumentElement.GetAttribute("status"))
            Finally
                IO.File.Delete(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "RIF.DAT"))
            End Try
        End Sub

        ' The engine wrapper hands the runways on, and the takeoff calculation ranks each.
        <Fact>
        Public Sub EngineWrapperRanksTheRunwaysItWasGiven()
            Dim engine As New EagleInteropServices
            engine.ApCodeOrigin = "EDDF"
            engine.MTOW = 79000
            Assert.True(engine.AddMultiRunway("25C", 0, 0, True))
            Assert.True(engine.AddMultiRunway("18", 0, 0, False))
            Assert.Equal(EagleInteropServices.ErrCodes.None, engine.CalcTakeoffWeight(EagleInteropServices.FormModes.NonInteract))
            Assert.Equal(2, engine.MultiRwys.item(2).Ranking)
            Assert.Equal(79000.0F, engine.MRTW)
        End Sub

        ' A multi-runway takeoff request with a runway that the engine refuses (no name) gives
        ' the results of the runways it took, each under its own name.
        <Fact>
        Public Sub MultiRunwayTakeoffAnswersTheRunwaysTheEngineTook()
            WriteInverted("RIF.DAT", ChrW(&H15) & ChrW(&H16) & "127.0.0.1" & ChrW(&H18) & "1")
            Try
                Dim result As String = String.Empty
                Assert.True(basMain.fMain.TCalcIn_13("<TCALC_REQ_IN System=""S1"" FormMode=""2"" SW=""13""><ATC_CODE>X1</ATC_CODE><FLIGHT_NUMBER>LH1</FLIGHT_NUMBER>" &
                    "<SCHED_DEP_DATE_TIME>20261215</SCHED_DEP_DATE_TIME><STD>1200</STD><AP_ORIGIN_CODE>EDDF</AP_ORIGIN_CODE><AIRCRAFT_ID>DABCD</AIRCRAFT_ID>" &
                    "<AIRCRAFT_TYPE>A320</AIRCRAFT_TYPE><ENGINE_TYPE>CFM</ENGINE_TYPE><RUNWAYs><STRUCTURE><UNIT CODE=""DIR"">T</UNIT><UNIT CODE=""PREV"">HPA</UNIT>" &
                    "<UNIT CODE=""SPEV"">KT</UNIT><UNIT CODE=""TEMV"">C</UNIT><UNIT CODE=""WGHV"">KG</UNIT></STRUCTURE><DATE_OF_DEPARTURE>20261215</DATE_OF_DEPARTURE>" &
                    "<ESTIMATED_TIME_DEPARTURE>1200</ESTIMATED_TIME_DEPARTURE><RUNWAYS_CALCULATION RESULTS=""All""><RUNWAY>25C</RUNWAY><RUNWAY/><RUNWAY>18</RUNWAY>" &
                    "</RUNWAYS_CALCULATION></RUNWAYs></TCALC_REQ_IN>", result))
                Assert.Equal({"25C", "18"}, Xml(result).GetElementsByTagName("RWY_NAME").Cast(Of XmlNode).Select(Function(n) n.InnerText).ToArray())
            Finally
                IO.File.Delete(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "RIF.DAT"))
            End Try
        End Sub

        ' With every server down the query gives an empty result and says so.
        <Fact>
        Public Sub QueryWithAllServersDownSaysSo()
            Dim sql As New clsSql(New List(Of String) From {"127.0.0.1"}) With {.Port = 1}
            Dim result As DataSet = sql.RunQuery("SELECT 1")
            Assert.Equal(0, result.Tables.Count)
            Assert.True(sql.AllServersDown)
            Assert.Equal("All servers are down", sql.LastError)
        End Sub
    End Class
End Namespace
