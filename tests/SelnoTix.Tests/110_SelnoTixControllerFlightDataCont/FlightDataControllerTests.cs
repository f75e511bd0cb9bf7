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
            public bool Update(SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern.ISubject source, SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern.IEvent raisedEvent, EventArgs args = null)
            {
                if (args is CErrorController.Events.InfoErrorEventArgs message) lock (Ids) Ids.Add(message.Message.InfoErrorIdent);
                return true;
            }
            public void OnExceptionoccurred(SelnoTix.Utility.ASErrorHandling.ASException ex) { }
        }

        public void Dispose()
        {
            var stored = new StoredMessages();
            CErrorController.CInfoErrorController.Instance.Subscribe(stored);
            CErrorController.CInfoErrorController.Instance.Unsubscribe(stored);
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

        // J1: the controller loads the account's aircraft and its calculator, and waits idle.
        [Fact]
        public void J1_ANewControllerLoadsItsDataAndStartsIdle()
        {
            using (var installed = new InstalledFlight())
            using (var controller = Controller(installed))
            {
                Assert.True(controller.dataAccess());
                Assert.IsType<FlightDataControllerIdleState>(controller.State);
                Assert.Contains(controller.AircraftList, a => a.Name == "B737");
            }
        }

        // J2: the flight rules chosen for the flight become the specification's rules; an unknown choice throws and
        // keeps the rules it had.
        [Fact]
        public void J2_FlightRulesAreSetOnTheSpecification()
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

        // J6: a flight is calculable only with its flight number, aircraft, airports, time and flight level.
        [Fact]
        public void J6_AFlightWithoutFlightNumberOrAircraftIsNotValid()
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

        // J10: the ATC form is generated from its parameters on a worker; without any it throws.
        [Fact]
        public void J10_TheATCFormNeedsItsParameters()
        {
            using (var installed = new InstalledFlight())
            using (var controller = Controller(installed))
            {
                Assert.Throws<ApplicationException>(() => controller.GenerateATCForm(null));
            }
        }

        // J15: the driftdown (GarneRix) feature is licensed per user; the licence check refuses here.
        [Fact]
        public void J15_DriftdownStopsAtTheLicenceCheck()
        {
            using (var installed = new InstalledFlight())
            using (var controller = Controller(installed))
            {
                Assert.False(controller.IsGarneRixDriftdownLicenseEnabled());
            }
        }

        // J17: an aircraft without FMS providers passes the FMS provider check whatever the user's settings.
        [Fact]
        public void J17_FMSProviderSettingsOfAnAircraftWithoutProvidersAreValid()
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

        // J18: the next legs of the tail are the crew briefing's registered flights of the following 36 hours, earliest
        // first; recalculated plans and other tails are left out.
        [Fact]
        public void J18_NextLegsComeFromTheRegisteredFlightsOfTheTail()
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

        // J19: the controller tells its listeners of a changed specification and of its temporary map items.
        [Fact]
        public void J19_ListenersHearOfSpecificationAndMapItemChanges()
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

        // J20: the filing type follows the user's and the aircraft's CFMU settings; the tray uploader has none, and a
        // flight log without its flight is not filed.
        [Fact]
        public void J20_AmexsyFilingTypeAndRefusedUploads()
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

        // J5: NAV data airports are always valid for a flight; recently used airports start empty.
        [Fact]
        public void J5_NavAirportsAreValidAndNoAirportWasUsedYet()
        {
            using (var installed = new InstalledFlight())
            using (var controller = Controller(installed))
            {
                Assert.True(controller.IsUserAirportValid(installed.Airport("EDDF")));
                Assert.Empty(controller.GetResentDepartureAirports());
            }
        }

        // J12: the en-route alternates (ERA) are searched around a point of the calculated flight path; a flight not yet
        // calculated has none.
        [Fact]
        public void J12_NoEnrouteAlternatesWithoutAFlightPath()
        {
            using (var installed = new InstalledFlight())
            {
                var handler = new SelnoTix.Controller.FlightDataController.ReducedContingencyFuel.ERAHandler(installed.Flight());
                Assert.Null(handler.GetDecisionPosition());
                Assert.Empty(handler.GetERAAirports(""));
            }
        }

        // J4: an ATC route is resolved only for a route between two airports; without one the result is a failure.
        [Fact]
        public void J4_ARouteWithoutItsAirportsIsNotResolved()
        {
            using (var installed = new InstalledFlight())
            using (var controller = Controller(installed))
            {
                var result = controller.ResolveRoute(installed.Flight(), null, DateTime.UtcNow, 350);
                Assert.False(result.ResolveSuccess);
                Assert.Equal("Route was not resolved due to missing data", result.ResolveError);
            }
        }

        // J7: a flight that cannot be calculated is not dispatched: nothing is uploaded to the crew briefing.
        [Fact]
        public void J7_AFlightThatCannotBeCalculatedIsNotDispatched()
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

        // J22: each recalculation job reports its end; a job without the flight's FLT text fails with the reason.
        [Fact]
        public void J22_ARecalculationJobWithoutItsFlightFails()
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

        // J22: a stop file ends the run before the next job and is removed.
        [Fact]
        public void J22_AStopFileEndsTheRun()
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
