Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.VB.Tests.SuitePrograms

Namespace FlightUpload
    ' The uploads of a computed flight to the crew-briefing back end, as 110's flight data controller makes them,
    ' against the stand-in back-end.
    <Collection(FastroutingSharedData.InstalledSuite.Name)>
    Public Class CrewBriefingUploadTests
        Implements IClassFixture(Of BackEnd), IDisposable

        Private ReadOnly StandIn As BackEnd

        Public Sub New(ByVal backEnd As BackEnd)
            StandIn = backEnd
            ComputedFlight.AddUser(backEnd)
            WebServiceFactoryFacade.RegisterPPSToCrewBriefingService(StandIn.Url("PPSToCrewBriefingService"))
            WebServiceFactoryFacade.RegisterAMEXSYService(StandIn.Url("AMEXSYService"))
            WebServiceFactoryFacade.RegisterCrewBriefingUploadedDocumentsService(StandIn.Url("CrewBriefingUploadedDocumentsService"))
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ComputedFlight.RemoveUser()
        End Sub

        Private Function Records(ByVal name As String) As String()
            Dim file = StandIn.Record(name & ".txt")
            Return If(IO.File.Exists(file), IO.File.ReadAllLines(file), New String() {})
        End Function

        ' The main log is uploaded for the account, then the ETOPS, FMS and recalc/route handlers send theirs
        ' under the flight log id it got.
        <Fact>
        Public Sub TheFlightLogAndItsHandlersDataAreUploaded()
            Dim spec = ComputedFlight.Flight()
            Dim log = ComputedFlight.Log(spec, "@@FMSUPLOAD ARINC", "@@FMSTEXT FPN/RI:DA:EGLL:AA:EDDM", "@@STARTETOPS", "TYPE,NAME,LAT,LON,DIST,MIN",
                                         "APT,EINN,N5242.1,W00855.5,120,45", "POINT,ETP-1,0912,EINN/BIKF,58.5,-20.25", "@@END")
            Dim result = New PPS8CBFlightlogUploader().UploadFlightlog(log)

            Assert.Equal(CBUploadResult.Success, result.Result)
            Assert.Equal(3, result.UploadHandlerResults.Count)
            Assert.All(result.UploadHandlerResults, Sub(r) Assert.Equal(CBUploadResult.Success, r.Result))
            Dim uploaded = Records("flightlogs").Last().Split(";"c)
            Assert.Equal(result.FlightlogIdInt.ToString(), uploaded(0))
            Assert.Equal("London Air", uploaded(2))
            Assert.Contains("@@FLT SK123", uploaded(4))
            Dim etops = Records("etops").Where(Function(l) l.StartsWith(result.FlightlogIdInt & ";" & uploaded(1))).Select(Function(l) l.Split(";"c)).ToList()
            Assert.Equal({"APT", "ETPPoint"}, etops.Select(Function(e) e(2)))
            Assert.Equal("EINN", etops(0)(3))
            Assert.Equal("ETP-1", etops(1)(4))
            Assert.Contains(Records("fmsuploads"), Function(l) l.Contains(";ARINC;London Air;FPN%2fRI%3aDA%3aEGLL%3aAA%3aEDDM"))
            Dim recalc = Records("recalcroutes").Last()
            Assert.StartsWith(uploaded(1) & ";London Air;", recalc)
            Assert.Contains("<AcftTail>OY-FBO</AcftTail>", recalc)
        End Sub

        ' The flight log of a flight that the PPS calculation calculated (its main log's lines end in CR LF) is
        ' uploaded with the PPS name and flight number read from its main log (FMS upload as the flight asks: none).
        <Fact>
        Public Sub TheCalculatedFlightLogIsUploaded()
            Dim spec = ComputedFlight.Flight()
            Dim result = New PPS8CBFlightlogUploader() With {.IsFMSUploadEnabled = spec.ShouldUploadFMS}.UploadFlightlog(ComputedFlight.Calculated(spec))
            Assert.True(CBUploadResult.Success = result.Result, result.ErrorDescription)
            Dim uploaded = Records("flightlogs").Last().Split(";"c)
            Assert.Equal({result.FlightlogIdInt.ToString(), "London Air"}, {uploaded(0), uploaded(2)})
            Assert.Contains("@@FLT SK123", uploaded(4))
        End Sub

        ' A flight log without its recalc file is not committed.
        <Fact>
        Public Sub AFlightLogWithoutItsRecalcFileIsNotUploaded()
            Dim log = ComputedFlight.Log(ComputedFlight.Flight())
            log.MainLogContent.RecalcFileContent = ""
            Dim count = Records("flightlogs").Length
            Dim result = New PPS8CBFlightlogUploader().UploadFlightlog(log)
            Assert.Equal(CBUploadResult.Failure, result.Result)
            Assert.Equal(count, Records("flightlogs").Length)
        End Sub

        ' The back end refuses the main log of a user whose account has no crew-briefing login (an account not
        ' installed here); its fault comes out as the web exception, and the validation text shown is the fault's
        ' message (under Mono's WCF the server's generic text, not the stand-in's own).
        <Fact>
        Public Sub AMainLogTheBackEndRefusesGivesItsValidationError()
            Dim uploader As New PPS8CBFlightlogUploader() With {
                .CurrentUser = New SelnoTix.Domain.Users.EUser(New SelnoTix.Domain.Users.EAccount With {.AccountId = 990001, .ICAO_ID = "UNK", .Name = "Unknown Air"})}
            Dim count = Records("flightlogs").Length
            Dim refused = Assert.Throws(Of CBFlightUploadWebException)(Function() uploader.UploadFlightlog(ComputedFlight.Log(ComputedFlight.Flight())))
            Dim fault = Assert.IsAssignableFrom(Of ServiceModel.FaultException)(refused.InnerException)
            Assert.False(String.IsNullOrEmpty(fault.Message))
            Assert.Equal(fault.Message, refused.Message)
            Assert.Equal(fault.Message, uploader.GetCBUploadValidationError(fault))
            Assert.Equal(count, Records("flightlogs").Length)
        End Sub

        ' With the user's legacy setting on, the user is asked before a calculated flight that someone downloaded from the
        ' crew briefing is uploaded again; a flight nobody downloaded is not asked about.
        <Fact>
        Public Sub AFlightThatWasDownloadedIsAskedAbout()
            Dim before As Object
            Using legacy = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\SELNOTIX\Legacy")
                before = legacy.GetValue("CheckIfFlightsWereDownloadedBeforeUpload")
                legacy.SetValue("CheckIfFlightsWereDownloadedBeforeUpload", "True")
            End Using
            Try
                ' the application reads its settings anew as it starts
                ASConfiguration.EApplication.StartApplication(New SelnoTix.Domain.ManagerFactory.MManagerFactory())
                SelnoTix.Legacy.EApplicationAccessor.SetApplicationInstance(ASConfiguration.EApplication.Instance)
                Dim uploader As New PPS8CBFlightlogUploader()
                Dim downloaded = uploader.PrepareFlightlogUpload(ComputedFlight.Calculated(ComputedFlight.Flight()))
                Dim notDownloaded = uploader.PrepareFlightlogUpload(ComputedFlight.Log(ComputedFlight.Flight()))
                IO.File.AppendAllText(StandIn.Record("downloads.txt"), downloaded.MainlogData.FlightInfo.GUIDid.ToString() & ";dispatch2;2026-12-20T06:00:00" & vbLf)
                Assert.True(uploader.ShouldAskUserAboutOverwriteDownloadedFlight(downloaded))
                Assert.False(uploader.ShouldAskUserAboutOverwriteDownloadedFlight(notDownloaded))
            Finally
                ' The Legacy key stays: 005's settings reader keeps it open, and Mono's registry reads nothing through a
                ' key that was deleted, nor through the reader's handle once another handle on that key is closed, so the
                ' reader is built anew for the tests after this one.
                Using legacy = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\SELNOTIX\Legacy")
                    If before Is Nothing Then legacy.DeleteValue("CheckIfFlightsWereDownloadedBeforeUpload", False) Else legacy.SetValue("CheckIfFlightsWereDownloadedBeforeUpload", before)
                End Using
                GetType(SelnoTix.Legacy.MSettingsManager).GetField("m_Instance", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
                ASConfiguration.EApplication.StartApplication(New SelnoTix.Domain.ManagerFactory.MManagerFactory())
                SelnoTix.Legacy.EApplicationAccessor.SetApplicationInstance(ASConfiguration.EApplication.Instance)
            End Try
        End Sub

        ' A critical handler that fails fails the upload (an FMS upload without its text); FMS upload can be
        ' switched off, and a handler type is held once.
        <Fact>
        Public Sub AFailingFMSHandlerFailsTheUploadUnlessFMSUploadIsOff()
            Dim uploader As New PPS8CBFlightlogUploader()
            Dim log = ComputedFlight.Log(ComputedFlight.Flight(), "@@FMSUPLOAD ARINC")
            Dim result = uploader.UploadFlightlog(log)
            Assert.Equal(CBUploadResult.Failure, result.Result)
            Assert.Equal("FMS Text data in mainlog is missing", result.ErrorDescription)

            uploader.IsFMSUploadEnabled = False
            Assert.False(uploader.IsFMSUploadEnabled)
            result = uploader.UploadFlightlog(ComputedFlight.Log(ComputedFlight.Flight(), "@@FMSUPLOAD ARINC"))
            Assert.Equal(CBUploadResult.Success, result.Result)
            Assert.Equal(2, result.UploadHandlerResults.Count)

            Dim handlers As New UploadHandlerCollection()
            handlers.AddUploadHandler(New FMSFlightUploadHandler())
            handlers.AddHandlerOfType(New FMSFlightUploadHandler())
            Assert.Single(handlers.UploadHandlers)
        End Sub

        ' The tray log line of the flight: account, aircraft, its type and tail, MTOW in pounds, route and times.
        <Fact>
        Public Sub TheTrayLogLineOfTheFlightIsUploaded()
            Dim spec = ComputedFlight.Flight()
            Dim result = New TrayLogUploadHandler().DoWork(ComputedFlight.Log(spec), False)
            Assert.Equal(CBUploadResult.Success, result.Result)
            Dim line = Records("traylogs").Last().Split(";"c)
            Assert.Equal({"London Air", "", "FBO450", If(spec.AircraftType.ICAOId, ""), "OY-FBO", "174165", "SK123-EGLL-EDDM", "EGLL", "EDDM", "202612200730"}, line.Take(10))
        End Sub

        ' The ATC flight plan of the calculated flight is filed through AMEXSY to the EUROCONTROL validation
        ' address; addresses that are not eight letters are left out of the filing, and a flight without a callsign is refused.
        <Fact>
        Public Sub TheFlightPlanIsFiledThroughAMEXSY()
            Dim spec = ComputedFlight.Flight()
            spec.Aircraft.ATCInfo.WakeTurbulenceCategory = "M"
            CType(spec.Aircraft.Type, SelnoTix.Domain.Aircraft.EAircraftType).ICAOId = "B738"
            spec.ATCTypeOfFlight = New SelnoTix.Domain.Aircraft.EATCTypeOfFlight("S")
            spec.SetFlightLevel(350, SelnoTix.Domain.ASInterfaces.Enums.EFlightLevelSource.ByUserSelection)
            Dim log = ComputedFlight.Parsed(spec)
            Dim uploader As New PPS8AMEXSYFlightUploader()

            Dim result = uploader.UploadAMEXSYFlight(log, AMEXSYFlightUploaderBase.CreateTestAdressCollection())
            Assert.True(CBUploadResult.Success = result.Result, result.ResultMessage & " " & result.ErrorDescription)
            Assert.StartsWith("(FPL-SKY123-IS", result.ResultMessage)
            Dim filed = Records("amexsy_flightplans").Last().Split(";"c)
            Assert.Equal({result.FPLId.ToString(), "London Air", "SKY123", "EGLL", "EDDM"}, filed.Take(5))
            Assert.Equal("EUCHZMFV", filed(7))

            Dim addresses = AMEXSYFlightUploaderBase.CreateTestAdressCollection()
            addresses.Add(New SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses.EAFTNAddress("EDDF12"))
            result = uploader.UploadAMEXSYFlight(log, addresses)
            Assert.Equal(CBUploadResult.Success, result.Result)
            Assert.Contains("EDDF12", result.ResultMessage)
            Assert.Equal("EUCHZMFV", Records("amexsy_flightplans").Last().Split(";"c)(7))
            spec.ATCCallsign = ""
            Assert.Equal("ATCCallsign is missing from the FlightSpec", uploader.UploadAMEXSYFlight(log, addresses).ResultMessage)
        End Sub

        ' A document goes to the crew briefing's flight with the flight's number, time and airports, in parts
        ' that the back end assembles.
        <Fact>
        Public Sub ADocumentIsUploadedToTheRegisteredFlight()
            Dim spec = ComputedFlight.Flight()
            IO.File.AppendAllText(IO.Path.Combine(StandIn.DataFolder, "registeredflights.txt"),
                                  vbLf & "London Air;7;OY-FBO;SK123-EGLL-EDDM;EGLL;EDDM;;;2026-12-20T07:30:00;2026-12-20T09:30:00;350;DCT;;0;0;0;false;" & vbLf)
            Dim pdf = IO.Path.Combine(StandIn.DataFolder, "LS123.pdf")
            Dim content = Text.Encoding.ASCII.GetBytes("%PDF-1.4" & vbLf).Concat(Enumerable.Repeat(CByte(65), 13000)).ToArray()
            IO.File.WriteAllBytes(pdf, content)

            Dim uploader As New Global.VB.SelnoTix.Foundation.ASCBDocumentUploader.CBDocumentUploader(spec, pdf)
            Assert.True(uploader.IsCurrentFlightUploaded)
            uploader.UploadDocumentToCurrentFlight()
            Assert.True(uploader.DocumentUploadSucceeded)
            Dim document = Records("cbdocuments").Last().Split(";"c)
            Assert.Equal({"London Air", "1", pdf.Replace(".pdf", "")}, document.Skip(1).Take(3))
            Assert.Equal({"SK123-EGLL-EDDM", "202612200730"}, document.Skip(5).Take(2))
            Assert.Equal(content, IO.File.ReadAllBytes(StandIn.Record("cbdocument_" & document(0) & ".pdf")))

            spec.FLTNumber = "SK999"
            Assert.False(New Global.VB.SelnoTix.Foundation.ASCBDocumentUploader.CBDocumentUploader(spec, pdf).IsCurrentFlightUploaded)
        End Sub

        ' An e-mail file (To, Subject, From, body) is sent through the service with the account's login and the
        ' program named in its body.
        <Fact>
        Public Sub AnEmailFileIsSentThroughTheService()
            Dim mail = IO.Path.Combine(StandIn.DataFolder, "mail.txt")
            IO.File.WriteAllText(mail, String.Join(vbNewLine, "ops@example.com", "Error report", "pps@example.com", "Something failed", "Program: PPS32Tray", "Regards"))
            Call New VBNameSpaceSucks.ASEmailer().Email(mail)
            Dim sent = Records("emails").Last().Split(";"c)
            Assert.Equal({"pps@example.com", "ops@example.com", "Error report"}, sent.Skip(2).Take(3))
            Assert.Equal(My.Computer.Name, sent(6))
            Assert.Equal("PPS32Tray", sent(7))
        End Sub
    End Class
End Namespace
