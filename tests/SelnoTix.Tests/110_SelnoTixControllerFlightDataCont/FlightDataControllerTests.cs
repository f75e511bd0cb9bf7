using System;
using System.IO;
using System.Linq;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Controller.FlightDataController.AmexsyUpload;
using SelnoTix.Controller.FlightDataController.NextLegFlightList;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Tests.DomainASFlight;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.ControllerFlightDataController
{
    /// <summary>
    /// 110's flight data controller as the flight planning module (112) creates it: for the user of an installation,
    /// over its aircraft, with the stand-in back-end.
    /// </summary>
    [Collection(Installation.Collection)]
    public class FlightDataControllerTests : IDisposable
    {
        // The messages the controller left for the program's banners are removed again after each job: an observer
        // of every level gets the stored ones on subscribing.
        private class StoredMessages : SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern.IObserver
        {
            public readonly System.Collections.Generic.List<Guid> Ids = new System.Collections.Generic.List<Guid>();
            public readonly System.Collections.Generic.List<string> Texts = new System.Collections.Generic.List<string>();
            public bool Update(SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern.ISubject source, SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern.IEvent raisedEvent, EventArgs args = null)
            {
                if (args is CErrorController.Events.InfoErrorEventArgs message) lock (Ids) { Ids.Add(message.Message.InfoErrorIdent); Texts.Add(message.Message.ErrorString); }
                return true;
            }
            public void OnExceptionoccurred(SelnoTix.Utility.ASErrorHandling.ASException ex) { }
        }

        private static StoredMessages Stored()
        {
            var stored = new StoredMessages();
            CErrorController.CInfoErrorController.Instance.Subscribe(stored);
            CErrorController.CInfoErrorController.Instance.Unsubscribe(stored);
            return stored;
        }

        public void Dispose()
        {
            var stored = Stored();
            foreach (Guid id in stored.Ids.ToList())
                CErrorController.CInfoErrorController.Instance.RemoveNotification(id);
        }

        private static CFlightDataController Controller(InstalledFlight installed)
        {
            WebServiceFactoryFacade.RegisterCrewBriefingUserService(ASWebServices.StandIn.Url("CrewBriefingUserService"));
            // the account's additional airport data (none beyond the NAV data)
            string airportData = Directory.CreateDirectory(Path.Combine(installed.AccountPath, "AirportData")).FullName;
            File.WriteAllText(Path.Combine(airportData, "aptdata.csv"), "ICAO;SID;STAR;CAT;X;Y;SIDSTARINATC;COMMENT\r\n");
            installed.WriteAccountFile("addinfo.csv", "ICAO;F1;T1;F2;T2;F3;T3;F4;T4;F5;T5");
            installed.WriteAccountFile("fuel.csv");
            return new CFlightDataController(installed.Installation.User, "8.0", false);
        }

        /// <summary>The installation's user as the crew briefing back end knows it (the stand-in's users, in its account).</summary>
        private static void KnownToTheBackEnd(InstalledFlight installed)
        {
            var user = installed.Installation.User;
            File.AppendAllText(Path.Combine(ASWebServices.StandIn.Folder, "data", "users.txt"),
                string.Join(";", user.UserNameString, user.Password, user.CurrentAccount.Name, "Test", "Pilot", "false", "false", "Ops") + Environment.NewLine);
        }

        /// <summary>
        /// The controller of a flight EDDF FFM UL975 TABUM EDDM that the PPS calculation stand-in calculated (036's
        /// calculated-flight helper), its flight log handed to the controller as a finished calculation hands it.
        /// </summary>
        private static CFlightDataController CalculatedController(InstalledFlight installed)
        {
            var flight = CalculatedFlight.Flight(installed);
            var route = SelnoTix.Domain.ASFlight.ExtensionMethods.FlightRouteExtensionMethods.CreateCustomFlightRoute(flight, "FFM UL975 TABUM", null, null, null, "Custom 1", null, "", "Custom");
            flight.FlightRoute = route;
            var log = CalculatedFlight.Calculate(flight, route);
            // the account's ATC remarks (none)
            File.WriteAllText(Path.Combine(installed.AccountPath, "Assets", "rmk18.csv"), "");
            var controller = Controller(installed);
            controller.DisableMainCalulation = true;
            controller.FlightSpec = flight;
            controller.FlightLog = log;
            return controller;
        }

        // A calculated flight log ends the calculation cycle: listeners hear of it, and its main log's FMS upload
        // flag follows the flight's own choice, made after the calculation.
        [Fact]
        public void ACalculatedFlightLogIsTakenAndItsMainLogProcessed()
        {
            using (var installed = new InstalledFlight())
            using (var controller = CalculatedController(installed))
            {
                Assert.True(controller.HasInitialCalculationFinished);
                var log = controller.FlightLog;
                log.MainLogContent.MainlogFileContent += "FMSUPLOAD;0\r\n";
                int changed = 0;
                controller.FlightLogChanged += (s, e) => changed++;
                controller.FlightSpec.ShouldUploadFMS = true;
                controller.FlightLog = log;
                Assert.Equal(1, changed);
                Assert.EndsWith("FMSUPLOAD;1\r\n", log.MainLogContent.MainlogFileContent);
            }
        }

        // The PDF flight log of a calculated flight is made from its log's PDF specification (the printed log of the
        // main log). The route analysis needs the route's overflight costs: none, no PDF.
        [Fact]
        public void ThePDFFlightLogIsMadeFromThePrintedLogOfTheCalculation()
        {
            using (var installed = new InstalledFlight())
            using (var controller = CalculatedController(installed))
            {
                controller.UpdatePDFFlightLog();
                Assert.StartsWith("%PDF", File.ReadAllText(controller.PDFFlightLogPath));
                File.Delete(controller.PDFFlightLogPath);
                Assert.Null(controller.UpdateRouteAnalysisPDF());
            }
        }

        // The briefing documents (NOTAMs, weather, route charts) of a calculated flight come from the briefing
        // services as PDF files.
        [Fact]
        public void BriefingDocumentsOfACalculatedFlightArePDFs()
        {
            using (var installed = new InstalledFlight())
            using (var controller = CalculatedController(installed))
            {
                KnownToTheBackEnd(installed);
                WebServiceFactoryFacade.RegisterRSChartsService(ASWebServices.StandIn.Url("RSChartsService"));
                WebServiceFactoryFacade.RegisterFlightInfoPDFService(ASWebServices.StandIn.Url("FlightInfoPDFService"));
                controller.GenerateNOTAMS(controller);
                controller.GenerateWX(controller);
                controller.GenerateRsCharts(controller);
                foreach (string pdf in new[] { controller.NOTAMSPDFPath, controller.WXPDFPath, controller.RsChartsPDFPath })
                {
                    Assert.StartsWith("%PDF", File.ReadAllText(pdf));
                    File.Delete(pdf);
                }
            }
        }

        // A load sheet is there once its file is; it goes to the flight on the crew briefing as its load sheet.
        [Fact]
        public void TheLoadSheetIsUploadedToTheFlight()
        {
            using (var installed = new InstalledFlight())
            using (var controller = Controller(installed))
            {
                KnownToTheBackEnd(installed);
                WebServiceFactoryFacade.RegisterPPSDocumentUploadService(ASWebServices.StandIn.Url("PPSDocumentUploadService"));
                controller.DisableMainCalulation = true;
                controller.FlightSpec = installed.Flight();
                string sheet = Path.Combine(installed.AccountPath, "Loadsheet.pdf");
                controller.LoadSheetFilePath = sheet;
                Assert.False(controller.LoadSheetCreated);
                File.WriteAllBytes(sheet, new byte[] { 37, 80, 68, 70, 45 });
                Assert.True(controller.LoadSheetCreated);
                controller.UploadLoadSheetToCrewBriefing();
                var stored = Assert.Single(ASWebServices.StandIn.Records("ppsdocuments").Select(l => l.Split(';')).Where(r => r[3] == controller.FlightSpec.Gufi.ToString()));
                Assert.Equal(("LoadSheet", "Loadsheet"), (stored[2], stored[4]));
            }
        }

        // One PDP (isolated aerodrome) warning at a time, and none once no new PDP calculation is needed; the
        // PDP point calculation is awaited between its start and its end.
        [Fact]
        public void OnePDPWarningAtATime_AndThePDPCalculationIsAwaited()
        {
            using (var installed = new InstalledFlight())
            using (var controller = Controller(installed))
            {
                controller.DisableMainCalulation = true;
                controller.FlightSpec = installed.Flight();
                controller.FlightSpec.IsPDPPlanningFlight = true;
                controller.FlightSpec.NeedPDPPlanningReCalc = true;
                controller.SetPDPWarning("Route changed");
                controller.SetPDPWarning("Flight level changed");
                var warning = Assert.Single(Stored().Texts.Where(t => t.StartsWith("Isolated Aerodrome PNR")));
                Assert.Contains("Flight level changed", warning);
                controller.FlightSpec.NeedPDPPlanningReCalc = false;
                controller.SetPDPWarning("Fuel changed");
                Assert.DoesNotContain(Stored().Texts, t => t.StartsWith("Isolated Aerodrome PNR"));

                controller.RaisePDPPointCalculationStarted();
                Assert.True(controller.IsAwaitingPDPPointCalculation);
                controller.RaisePDPPointCalculationEnded();
                Assert.False(controller.IsAwaitingPDPPointCalculation);
            }
        }

        // The RAIM prediction stays off behind its licence (refused here); a prediction file goes to the flight on
        // the crew briefing only once the flight is there.
        [Fact]
        public void RaimPredictionBehindItsLicence_AndItsFileGoesToAnUploadedFlight()
        {
            using (var installed = new InstalledFlight())
            using (var controller = Controller(installed))
            {
                KnownToTheBackEnd(installed);
                WebServiceFactoryFacade.RegisterPPSDocumentUploadService(ASWebServices.StandIn.Url("PPSDocumentUploadService"));
                controller.DisableMainCalulation = true;
                controller.FlightSpec = installed.Flight();
                var raim = new CRaimPredictionController(controller);
                Assert.False(raim.FlightReadyForRaimPrediction);
                Assert.Null(raim.GetRaimPrediction());

                string pdf = Path.Combine(installed.AccountPath, "Raim.pdf");
                File.WriteAllBytes(pdf, new byte[] { 37, 80, 68, 70, 45 });
                Func<int> uploaded = () => ASWebServices.StandIn.Records("ppsdocuments").Count(l => l.Split(';')[3] == controller.FlightSpec.Gufi.ToString());
                controller.UploadRaimPredictionToCrewBriefing(pdf);
                Assert.Equal(0, uploaded());
                controller.FlightSpec.WasUploadedToCrewbriefing = true;
                controller.UploadRaimPredictionToCrewBriefing(pdf);
                Assert.Equal(1, uploaded());
            }
        }

        // The risk assessment of the calculated flight's route, once made, is fetched as a PDF on a worker.
        [Fact]
        public void TheRiskAssessmentOfTheRouteIsAPDF()
        {
            using (var installed = new InstalledFlight())
            using (var controller = CalculatedController(installed))
            {
                WebServiceFactoryFacade.RegisterRiskAssessmentService(ASWebServices.StandIn.Url("RiskAssessmentService"));
                Func<string> pdf = () =>
                {
                    controller.RiskAssessmentPdfPath = null;
                    controller.UpdateRiskAssesments();
                    for (int i = 0; i < 300 && controller.RiskAssessmentPdfPath == null; i++) System.Threading.Thread.Sleep(100);
                    return controller.RiskAssessmentPdfPath;
                };
                // the assessment is made when the user opens it (112's risk assessment view); before that, no PDF.
                // It spans the route time, from off-block to on-block of the calculated sequence
                Assert.InRange(controller.RouteTime.TotalMinutes, 20, 40);
                Assert.Equal("", pdf());
                Assert.True(SelnoTix.Domain.ASFlight.Mediator.Adapters.RiskAssessment.MRiskAssessmentAdapter.GetRiskAssessmentUri(controller.FlightSpec, controller.SelectedRoute, controller.RouteTime).Status);
                pdf();
                Assert.StartsWith("%PDF", File.ReadAllText(controller.RiskAssessmentPdfPath));
                File.Delete(controller.RiskAssessmentPdfPath);
            }
        }


        // The auto-dispatch worker's run over the account's scheduled flights: the flight inside the upload window
        // is chosen and loaded into a flight specification; the test's aircraft (024's AC6 file) has no structure
        // profile to seat the flight's crew in, so the flight is skipped there and the run goes on.
        [Fact]
        public void TheScheduledFlightIsChosenAndLoaded_AndOneThatCannotBeLoadedIsSkipped()
        {
            using (var installed = new InstalledFlight())
            {
                var user = installed.Installation.User;
                KnownToTheBackEnd(installed);
                WebServiceFactoryFacade.RegisterLegacyScheduledFlightService(ASWebServices.StandIn.Url("LegacyScheduledFlightService"));
                WebServiceFactoryFacade.RegisterRetrieveScheduledFlightService(ASWebServices.StandIn.Url("RetrieveScheduledFlightService"));
                WebServiceFactoryFacade.RegisterFlightRegistrationService(ASWebServices.StandIn.Url("FlightRegistrationService"));
                WebServiceFactoryFacade.RegisterPPSToCrewBriefingService(ASWebServices.StandIn.Url("PPSToCrewBriefingService"));
                string flt = "D" + Guid.NewGuid().ToString("N").Substring(0, 5).ToUpper();
                var std = DateTime.UtcNow.AddHours(5);
                std = new DateTime(std.Year, std.Month, std.Day, std.Hour, std.Minute, 0);
                using (var client = WebServiceFactoryFacade.GetLegacyScheduledFlightService())
                    Assert.True(client.UploadFlights(user.CurrentAccount.Name, new ASUploadScheduleFlightsLegacy.ArrayOfClsUploadFlight { new ASUploadScheduleFlightsLegacy.clsUploadFlight {
                        FLT = flt, ACFT = "B737", DEP = "EDDF", DEST = "EDDM", STD = std, STA = std.AddMinutes(50), PAX = 120, CARGO = 800, FL = "350", CMD = "ABE", COP = "CDA" } }).SUCCEED);
                // no flights barred from upload, no auto-upload rules, no aircraft configurations
                installed.WriteAccountFile("NoUpload.csv");
                installed.WriteAccountFile("autoupload.csv");
                installed.WriteAccountFile("acconfig.csv", "TYPE;FLT;ADEP;ADES;DAYS;FROM;TO;CONFIG;PAX;CARGO;ROUTE;PAYLOAD;TEXT;MTOM;MLM;PROFILE;TAILS");
                var progress = new System.Collections.Generic.List<string>();
                // as the auto-dispatch worker (not in the repository) starts: 056's manager set of the unattended upload
                ASConfiguration.EApplication.StartApplication(new SelnoTix.Domain.ASUploadScheduleFlight.Manager.MAutoUploadManagerFactory());
                try
                {
                    // the account's aircraft B737 with its type's cruise performance
                    installed.Aircraft();
                    var emails = new SelnoTix.Domain.ASUploadScheduleFlight.ASEmailHandler.MSendEmailManager(user, "AutoDispatch");
                    var settings = new SelnoTix.Business.Configuration.Model.ScheduledFlightPlanningSettings { UploadHours = "6,12", LatestUpdateMinutes = "30", PaxDifference = "10", CargoDifference = "500", ZeroFuelMassDifference = "500" };
                    var source = new SelnoTix.Controller.AutoUploadService.Configuration.WebserviceScheduledFlightSource(new SelnoTix.Domain.ASUploadScheduleFlight.Entity.EDefaultAutoUploadFlightChooser(settings, null), emails);
                    var dispatch = new CAutoDispatchController(user, "8.0", ASConfiguration.EApplication.UserInstance(user).UserSettings, source, emails, null);
                    dispatch.ProgressUpdated += (s, e) => progress.Add(e.FlightId + ": " + e.Message);
                    dispatch.CalculateAndUploadFlights();
                }
                finally
                {
                    ASConfiguration.EApplication.StartApplication(SelnoTix.Domain.ManagerFactory.MManagerFactory.Instance);
                }
                string magic = flt + "-" + std.ToString("yyyyMMdd-HHmm") + "-EDDF-EDDM";
                Assert.Contains(progress, p => p.StartsWith(": Found ") && p.EndsWith(" will be calculated"));
                Assert.Contains(progress, p => p.StartsWith(magic + ": Loading data - Flight "));
                Assert.Contains(progress, p => p.StartsWith(magic + ": Skip flight: "));
            }
        }

        // The flight's ATC route between its airports is resolved on the NAV data of its time.
        [Fact]
        public void TheFlightsATCRouteIsResolved()
        {
            using (var installed = new InstalledFlight())
            using (var controller = Controller(installed))
            {
                var flight = CalculatedFlight.Flight(installed);
                var route = SelnoTix.Domain.ASFlight.ExtensionMethods.FlightRouteExtensionMethods.CreateCustomFlightRoute(flight, "FFM UL975 TABUM", null, null, null, "Custom 1", null, "", "Custom");
                var result = controller.ResolveRoute(flight, route, SelnoTix.Tests.NavigationDataManager.Nav2.ValidTime, 350);
                Assert.True(result.ResolveSuccess, result.ResolveError);
            }
        }

        // The calculated flight's route and waypoint distances agree with its log.
        [Fact]
        public void TheCalculatedFlightsDistancesAreValid()
        {
            using (var installed = new InstalledFlight())
            using (var controller = CalculatedController(installed))
            {
                Assert.True(controller.IsFlightLogDestinationRouteDistanceValid());
                Assert.True(controller.IsFlightLogDestinationWaypointDistancesValid());
            }
        }

        // The AFTN addresses of a new calculation become the flight's; an address the user added stays, and one
        // the user stopped filing to stays off.
        [Fact]
        public void TheUsersAFTNAddressChoicesSurviveANewCalculation()
        {
            using (var installed = new InstalledFlight())
            using (var controller = CalculatedController(installed))
            {
                Func<SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses.AFTNAddressesCollection> calculated = () =>
                {
                    var addresses = new SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses.AFTNAddressesCollection();
                    addresses.Add(new SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses.EAFTNAddress("EDGGZQZX"));
                    addresses.Add(new SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses.EAFTNAddress("EDMMZQZX"));
                    return addresses;
                };
                var log = controller.FlightLog;
                var flight = controller.FlightSpec;
                log.AFTNAddresses = calculated();
                controller.MergeAFTNAddresses(log);
                Assert.Same(log.AFTNAddresses, flight.UserSpecifiedAFTNAdresses);

                ((SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses.EAFTNAddress)flight.UserSpecifiedAFTNAdresses.AllItems[1]).ShouldFileTo = false;
                flight.UserSpecifiedAFTNAdresses.Add(new SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses.EAFTNAddress("EDDFZPZX"));
                log.AFTNAddresses = calculated();
                controller.MergeAFTNAddresses(log);
                var merged = flight.UserSpecifiedAFTNAdresses.AllItems.Cast<SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses.EAFTNAddress>().ToList();
                Assert.Equal(new[] { "EDGGZQZX", "EDMMZQZX", "EDDFZPZX" }, merged.Select(a => a.Code));
                Assert.Equal(new[] { true, false, true }, merged.Select(a => a.ShouldFileTo));
            }
        }


        // The controller loads the account's aircraft and its calculator, and waits idle.
        [Fact]
        public void ANewControllerLoadsItsDataAndStartsIdle()
        {
            using (var installed = new InstalledFlight())
            using (var controller = Controller(installed))
            {
                Assert.True(controller.dataAccess());
                Assert.IsType<FlightDataControllerIdleState>(controller.State);
                Assert.Contains(controller.AircraftList, a => a.Name == "B737");
            }
        }

        // The flight rules chosen for the flight become the specification's rules; an unknown choice throws and
        // keeps the rules it had.
        [Fact]
        public void FlightRulesAreSetOnTheSpecification()
        {
            using (var installed = new InstalledFlight())
            using (var controller = Controller(installed))
            {
                controller.DisableMainCalulation = true;
                controller.FlightSpec = installed.Flight();
                controller.SetFlightRulesForFlight(FlightRulesType.IFRThenVFR);
                Assert.IsType<IFRThenVFRFlightRule>(controller.FlightSpec.FlightRules);
                controller.SetFlightRulesForFlight(FlightRulesType.V);
                Assert.IsType<EVisualFlightRules>(controller.FlightSpec.FlightRules);
                Assert.Throws<Exception>(() => controller.SetFlightRulesForFlight((FlightRulesType)9));
                Assert.IsType<EVisualFlightRules>(controller.FlightSpec.FlightRules);
            }
        }

        // With no name from the crew briefing and an empty disp.csv in the account, the dispatcher is the Windows
        // account.
        [Fact]
        public void AnEmptyDispatcherFileFallsBackToTheWindowsAccount()
        {
            using (var installed = new InstalledFlight())
            using (var controller = Controller(installed))
            {
                installed.WriteAccountFile("disp.csv");
                Assert.Equal(Environment.UserName, controller.LoadDispathcerName());
            }
        }

        // A flight is calculable only with its flight number, aircraft, airports, time and flight level.
        [Fact]
        public void AFlightWithoutFlightNumberOrAircraftIsNotValid()
        {
            using (var installed = new InstalledFlight())
            using (var controller = Controller(installed))
            {
                var flight = installed.Flight();
                controller.DisableMainCalulation = true;
                controller.FlightSpec = flight;
                Assert.False(controller.IsFlightValid());
                flight.FLTNumber = "SK123";
                Assert.False(controller.IsFlightValid());
                flight.AircraftState = new SelnoTix.Domain.Aircraft.Entity.EFBOAircraft { Name = "FBO450", TrueAirSpeed = 450 }.CreateStateObject();
                Assert.False(controller.IsFlightValid());
                flight.SetFlightLevel(350, SelnoTix.Domain.ASInterfaces.Enums.EFlightLevelSource.ByUserSelection);
                Assert.True(controller.IsFlightValid());
            }
        }

        // The ATC form is generated from its parameters on a worker; without any it throws.
        [Fact]
        public void TheATCFormNeedsItsParameters()
        {
            using (var installed = new InstalledFlight())
            using (var controller = Controller(installed))
            {
                Assert.Throws<ApplicationException>(() => controller.GenerateATCForm(null));
            }
        }

        // The driftdown (GarneRix) feature is licensed per user; the licence check refuses here.
        [Fact]
        public void DriftdownStopsAtTheLicenceCheck()
        {
            using (var installed = new InstalledFlight())
            using (var controller = Controller(installed))
            {
                Assert.False(controller.IsGarneRixDriftdownLicenseEnabled());
            }
        }

        // An aircraft without FMS providers passes the FMS provider check whatever the user's settings.
        [Fact]
        public void FMSProviderSettingsOfAnAircraftWithoutProvidersAreValid()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = installed.Flight();
                Assert.True(SelnoTix.Controller.FlightDataController.FMSProvider.FMSProviderHandler.ValidateFMSProviderSettings(flight, null));
                flight.AircraftState = ((SelnoTix.Domain.Aircraft.EAircraft)installed.Aircraft()).CreateStateObject();
                var settings = ASConfiguration.EApplication.UserInstance(installed.Installation.User).UserSettings;
                Assert.True(SelnoTix.Controller.FlightDataController.FMSProvider.FMSProviderHandler.ValidateFMSProviderSettings(flight, settings));
            }
        }

        // The next legs of the tail are the crew briefing's registered flights of the following 36 hours, earliest
        // first; recalculated plans and other tails are left out.
        [Fact]
        public void NextLegsComeFromTheRegisteredFlightsOfTheTail()
        {
            string shared = Path.Combine(Path.GetTempPath(), "p110", Guid.NewGuid().ToString("N"));
            try
            {
                var account = new SelnoTix.Domain.Users.EAccount(1, "EDDF", "PPS-DEMO", new SelnoTix.Utility.ASIoUtility.ASDirectory(Path.Combine(shared, "EDDF")), false);
                var user = new SelnoTix.Domain.Users.EUser(1, new SelnoTix.Domain.Configurations.Entity.Users.EUserName("pilot1"), "secret1", account);
                WebServiceFactoryFacade.RegisterFlightRegistrationService(ASWebServices.StandIn.Url("FlightRegistrationService"));
                string tail = "OY-" + Guid.NewGuid().ToString("N").Substring(0, 4).ToUpper();
                var from = new DateTime(2031, 5, 4, 6, 0, 0);
                Action<string, int, bool, string> register = (flt, hours, recalculated, regTail) => File.AppendAllText(
                    Path.Combine(ASWebServices.StandIn.Folder, "data", "records", "registeredflights.txt"),
                    string.Join(";", "PPS-DEMO", 1, regTail, flt, "EKCH", "ESSA", "ESGG", "", from.AddHours(hours).ToString("s"), from.AddHours(hours + 1).ToString("s"),
                                "370", "DCT NEXEN DCT", "EKCHESSA01", "90", "5200", "65", recalculated ? "true" : "false", "PIC:ABE") + Environment.NewLine);
                register("N2", 8, false, tail);
                register("N1", 3, false, tail);
                register("NR", 5, true, tail);
                register("NX", 4, false, "OY-OTHER");
                register("N9", 40, false, tail);

                NextLegListWithNextLeg legs = NextLegFlightListHandler.GetFlightDataNextLegs(user, tail, from);
                Assert.Equal(2, legs.NextLegList.Count);
                Assert.StartsWith(from.AddHours(3).ToString("yyyyMMdd;HHmm"), legs.NextLegList[0]);
                Assert.StartsWith(from.AddHours(8).ToString("yyyyMMdd;HHmm"), legs.NextLegList[1]);
                Assert.Null(NextLegFlightListHandler.GetFlightDataNextLegs(user, "OY-NONE", from).NextLegList);
            }
            finally
            {
                if (Directory.Exists(shared)) Directory.Delete(shared, true);
            }
        }

        // The controller tells its listeners of a changed specification and of its temporary map items.
        [Fact]
        public void ListenersHearOfSpecificationAndMapItemChanges()
        {
            using (var installed = new InstalledFlight())
            using (var controller = Controller(installed))
            {
                int specChanged = 0, mapChanged = 0;
                controller.FlightSpecificationChanged += (s, e) => specChanged++;
                controller.TemporaryMapItemsCollectionChanged += (s, e) => mapChanged++;
                controller.RaiseFlightSpecChangedEvent();
                controller.ClearTemporaryMapItems();
                Assert.Equal(1, specChanged);
                Assert.Equal(1, mapChanged);
                Assert.Empty(controller.TemporaryMapItems.Items);
            }
        }

        // The filing type follows the user's and the aircraft's CFMU settings; the tray uploader has none, and a
        // flight log without its flight is not filed.
        [Fact]
        public void AmexsyFilingTypeAndRefusedUploads()
        {
            using (var installed = new InstalledFlight())
            {
                var user = installed.Installation.User;
                var aircraft = installed.Aircraft();
                var amexsy = new CAmexsyUploadController(new AMEXSYUploader());
                Assert.Equal("NONE", amexsy.GetAmexsyFilingType(user, aircraft));
                aircraft.UseTESTCFMU = true;
                Assert.Equal("TESTCFMU", amexsy.GetAmexsyFilingType(user, aircraft));
                Assert.Throws<InvalidOperationException>(() => amexsy.UploadToAmexsy(new SelnoTix.Domain.ASFlight.FlightLog.EFlightLog(), null));
                Assert.Throws<NotSupportedException>(() => new CAmexsyUploadController(new AmexsyTrayUploader()).GetAmexsyFilingType(user, aircraft));
            }
        }

        // NAV data airports are always valid for a flight; recently used airports start empty.
        [Fact]
        public void NavAirportsAreValidAndNoAirportWasUsedYet()
        {
            using (var installed = new InstalledFlight())
            using (var controller = Controller(installed))
            {
                Assert.True(controller.IsUserAirportValid(installed.Airport("EDDF")));
                Assert.Empty(controller.GetResentDepartureAirports());
            }
        }

        // The en-route alternates (ERA) are searched around a point of the calculated flight path, three quarters
        // along it (between TABUM and EDDM); a flight not yet calculated has none.
        [Fact]
        public void TheEnrouteAlternatesDecisionPointLiesOnTheCalculatedFlightPath()
        {
            using (var installed = new InstalledFlight())
            {
                var handler = new SelnoTix.Controller.FlightDataController.ReducedContingencyFuel.ERAHandler(installed.Flight());
                Assert.Null(handler.GetDecisionPosition());
                Assert.Empty(handler.GetERAAirports(""));
                using (var controller = CalculatedController(installed))
                {
                    var position = new SelnoTix.Controller.FlightDataController.ReducedContingencyFuel.ERAHandler(controller.FlightSpec,
                        (SelnoTix.Domain.ASFlight.FlightLog.EFlightLog)controller.FlightLog).GetDecisionPosition();
                    Assert.InRange(position.Latitude, 48.35, 49.5);
                    Assert.InRange(position.Longitude, 10.2, 11.79);
                }
            }
        }

        // An ATC route is resolved only for a route between two airports; without one the result is a failure.
        [Fact]
        public void ARouteWithoutItsAirportsIsNotResolved()
        {
            using (var installed = new InstalledFlight())
            using (var controller = Controller(installed))
            {
                var result = controller.ResolveRoute(installed.Flight(), null, DateTime.UtcNow, 350);
                Assert.False(result.ResolveSuccess);
                Assert.Equal("Route was not resolved due to missing data", result.ResolveError);
            }
        }

        // A flight that cannot be calculated is not dispatched: nothing is uploaded to the crew briefing.
        [Fact]
        public void AFlightThatCannotBeCalculatedIsNotDispatched()
        {
            using (var installed = new InstalledFlight())
            using (var controller = Controller(installed))
            {
                WebServiceFactoryFacade.RegisterPPSToCrewBriefingService(ASWebServices.StandIn.Url("PPSToCrewBriefingService"));
                controller.DisableMainCalulation = true;
                controller.FlightSpec = installed.Flight();
                int uploaded = ASWebServices.StandIn.Records("flightlogs").Length;
                controller.DispatchFlight(false, true, false, false);
                Assert.Equal("MAN", controller.FlightSpec.AutoManual);
                Assert.Null(controller.FlightLog);
                Assert.Equal(uploaded, ASWebServices.StandIn.Records("flightlogs").Length);
            }
        }

        // Each recalculation job reports its end; a job without the flight's FLT text fails with the reason.
        [Fact]
        public void ARecalculationJobWithoutItsFlightFails()
        {
            using (var installed = new InstalledFlight())
            {
                var user = installed.Installation.User;
                var job = new SelnoTix.Domain.ASFlight.Entity.FlightSpecification.ERecalcFlightSpecification(Guid.NewGuid(), Guid.NewGuid(), new System.Diagnostics.Stopwatch());
                var statuses = new System.Collections.Generic.List<AutoRecalcUpdateJobStatusEventArgs>();
                using (var recalc = new CAutoRecalcController(user, "8.0", ASConfiguration.EApplication.UserInstance(user).UserSettings, null,
                    new System.Collections.Generic.List<SelnoTix.Domain.ASInterfaces.EntityInterfaces.IERecalcFlightSpecification> { job }))
                {
                    recalc.ProgressUpdateJobStatus += (s, e) => statuses.Add(e);
                    recalc.CalculateAndUploadFlights();
                }
                var status = Assert.Single(statuses);
                Assert.Equal(UpdateJobStatusType.FailRecalculationJob, status.JobStatusType);
                Assert.Equal(job.JobId, status.JobId);
                Assert.Contains("FLTstring is null", status.StatusMessage);
            }
        }

        // A stop file ends the run before the next job and is removed.
        [Fact]
        public void AStopFileEndsTheRun()
        {
            using (var installed = new InstalledFlight())
            {
                var user = installed.Installation.User;
                string stop = Path.Combine(installed.AccountPath, "stop.job");
                File.WriteAllText(stop, "");
                var job = new SelnoTix.Domain.ASFlight.Entity.FlightSpecification.ERecalcFlightSpecification(Guid.NewGuid(), Guid.NewGuid(), new System.Diagnostics.Stopwatch());
                int statuses = 0;
                using (var recalc = new CAutoRecalcController(user, "8.0", ASConfiguration.EApplication.UserInstance(user).UserSettings, stop,
                    new System.Collections.Generic.List<SelnoTix.Domain.ASInterfaces.EntityInterfaces.IERecalcFlightSpecification> { job }))
                {
                    recalc.ProgressUpdateJobStatus += (s, e) => statuses++;
                    Assert.Throws<ApplicationException>(() => recalc.CalculateAndUploadFlights());
                }
                Assert.False(File.Exists(stop));
                Assert.Equal(0, statuses);
            }
        }
    }
}
