using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using ConfigurationUtilities;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Controller.RouteDataController;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Tests.DomainASFlight;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.NavigationDataManager;
using Xunit;

namespace SelnoTix.Tests.RouteDataController
{
    /// <summary>
    /// The route data controllers of a flight EDDF-EDDM (FL350, the account's B737, Nav2's data set) as the flight
    /// planning view models own them, over the flight data controller (110) that holds the flight.
    /// </summary>
    [Collection(Installation.Collection)]
    public class RouteDataControllerTests
    {
        internal sealed class Flight : IDisposable
        {
            public readonly InstalledFlight Installed = new InstalledFlight();
            public readonly CFlightDataController FlightDataController;

            public Flight(Action<SelnoTix.Domain.ASFlight.FlightSpecification.EFlightSpecification> configure = null)
            {
                ForgetAccounts();
                Directory.CreateDirectory(Path.Combine(Installed.AccountPath, "CompanyRouteDataset"));
                FlightDataController = new CFlightDataController(Installed.Installation.User, "8.0", false);
                Assert.True(FlightDataController.dataAccess());
                // the flight as the flight list opens it: made, then handed to the controller
                var spec = Installed.Flight();
                spec.AircraftState = Installed.Aircraft().CreateStateObject();
                spec.SetFlightLevel(350, EFlightLevelSource.User);
                spec.ATCTypeOfFlight = new SelnoTix.Domain.Aircraft.EATCTypeOfFlight("S");
                spec.ALT1 = Installed.Airport("EKCH");
                spec.DALT = Installed.Airport("EGLL");
                configure?.Invoke(spec);
                FlightDataController.FlightSpec = spec;
            }

            public ASInterfaces.UserInterfaces.IUser User => Installed.Installation.User;

            public CDestinationRouteDataController Destination() =>
                new CDestinationRouteDataController(User, FlightDataController, ConfigurationHelper.GetConfiguration(User).Features);

            public void Dispose()
            {
                FlightDataController.Dispose();
                ForgetAccounts();
                Installed.Dispose();
            }
        }

        /// <summary>The route editor manager keeps each account's route folder for the life of the program.</summary>
        private static void ForgetAccounts()
        {
            foreach (var field in typeof(CompanyRoutesEditorManager).GetFields(System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance))
                (field.GetValue(CompanyRoutesEditorManager.Instance) as System.Collections.IDictionary)?.Clear();
        }

        // The destination leg's controller reads the flight's airports, level and time; the route types to fetch
        // follow the automatic loading settings.
        [Fact]
        public void DestinationControllerFollowsTheFlight()
        {
            using (var flight = new Flight())
            using (var controller = flight.Destination())
            {
                Assert.Equal("EDDF", controller.DepartureAirport.Identifier);
                Assert.Equal("EDDM", controller.DestinationAirport.Identifier);
                Assert.Equal(350, controller.Flightlevel);
                Assert.Equal(Nav2.ValidTime, controller.DepartureTime);
                Assert.Equal(350, controller.GetFlightRules().Flightlevel);
                Assert.True(controller.IsDestinationRoutes);
            }
        }

        // An ATC route is resolved against NAV2 between the leg's airports; an unknown airway is an error.
        [Fact]
        public void AtcRouteIsParsedAndChecked()
        {
            using (var flight = new Flight())
            using (var controller = flight.Destination())
            {
                var result = controller.ParseAtcRoute("FFM UL975 TABUM", 350);
                Assert.True(result.ResolveSuccess, result.ResolveError);
                Assert.Contains(result.ResolvedRoute.Route, p => p.Identifier == "ANEKI");
                Assert.False(controller.ParseAtcRoute("FFM UL999 TABUM", 350).ResolveSuccess);

                var route = controller.CreateCustomRoute();
                Assert.True(controller.IsAtcRouteValid(route, "FFM UL975 TABUM", out string error), error);
                Assert.NotNull(route.ResolvedAtcRoute);
            }
        }

        // A custom route takes the leg's level and the custom source; added, it is announced and its NAV
        // validity set (a route inside Germany is subject to NM validation).
        [Fact]
        public void CustomRouteIsAnnouncedAndValidated()
        {
            using (var flight = new Flight())
            using (var controller = flight.Destination())
            {
                var announced = new List<EFlightRoute>();
                controller.RoutesAvailable += routes => announced.AddRange(routes);
                ECustomFlightRoute custom = controller.CreateCustomRoute();
                Assert.Equal(350, custom.FlightLevel);
                Assert.Equal(ERouteSource.CustomRouteSource, custom.RouteSource);
                controller.UpdateATCRouteItems(custom, "FFM UL975 TABUM", false);
                controller.AddCustomRoute(custom);
                Assert.Same(custom, Assert.Single(announced));

                // as the shell (113) sets it up: the NM validation through the flight-plan validation service
                SelnoTix.Domain.ASFlight.NMValidationHandling.NMValidationManagerLocator.ValidationManager =
                    new SelnoTix.Domain.ASFlight.NMValidationHandling.NMValidationManager(new SelnoTix.Domain.ASFlight.NMValidationHandling.NMValidationCaller(), 600000);
                SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.RegisterFlightPlanValidationService(SelnoTix.Tests.ASWebServices.StandIn.Url("FlightPlanValidationService"));
                controller.ValidateRoute(custom);
                Assert.True(custom.ValidationState.IsNAVValid);
                Assert.True(custom.ValidationState.IsSubjectToNMValidation);
                Assert.NotNull(custom.ValidationState.IsRegionValid);
            }
        }

        // A route saved as a company route lands in the account's route file; the next one of the pair gets the
        // next variant.
        [Fact]
        public void RouteIsSavedAsCompanyRoute()
        {
            using (var flight = new Flight())
            using (var controller = flight.Destination())
            {
                var route = controller.CreateCustomRoute();
                controller.UpdateATCRouteItems(route, "FFM UL975 TABUM", false);
                Assert.False(controller.DoesCityPairRouteExist(route));
                controller.SaveRouteWithTypeAndVariant(route, "A", "1", "test route");
                Assert.Contains("FFM UL975 TABUM", File.ReadAllText(Path.Combine(flight.Installed.AccountPath, "CompanyRouteDataset", "PPSRoute.pps")));
                Assert.True(controller.DoesCityPairRouteExist(route));
                Assert.Equal("2", controller.GetNextRouteVariant(route));
            }
        }

        // A refresh fetches the company routes of the city pair in the background and announces them.
        [Fact]
        public void RefreshFetchesTheCompanyRoutes()
        {
            using (var flight = new Flight())
            {
                CompanyRoutesEditorManager.CreateRoute(flight.User, CompanyRoutesEditorProgramAccessTypes.CompanyRoutesEditorInWindow,
                    new ClsRouteListItem { Adep = "EDDF", Dest = "EDDM", RouteName = "FRAMUC", RouteType = "", RouteVariant = "1", Flightlevel = "350", Route = "FFM UL975 TABUM" });
                using (var controller = flight.Destination())
                {
                    var announced = new List<EFlightRoute>();
                    var done = new ManualResetEventSlim();
                    controller.RoutesAvailable += routes => { lock (announced) announced.AddRange(routes); };
                    controller.RouteUpdateCompleted += (s, e) => done.Set();
                    controller.RouteTypeFlags = RouteTypeFlags.Company;
                    controller.ForceRouteRefresh(true);
                    Assert.True(done.Wait(60000));
                    var route = Assert.Single(announced.Distinct());
                    Assert.Equal(ERouteSource.CompanyRouteSource, route.RouteSource);
                    Assert.Contains("UL975", route.ATCRoute);
                }
            }
        }

        /// <summary>A refresh of the given route types; the routes announced until the controller reports it done.</summary>
        private static List<EFlightRoute> Refresh(CRouteDataController controller, RouteTypeFlags types)
        {
            var announced = new List<EFlightRoute>();
            var done = new ManualResetEventSlim();
            controller.RoutesAvailable += routes => { lock (announced) announced.AddRange(routes); };
            controller.RouteUpdateCompleted += (s, e) => done.Set();
            controller.RouteTypeFlags = types;
            controller.ForceRouteRefresh(true);
            Assert.True(done.Wait(60000));
            lock (announced)
                return announced.Distinct().ToList();
        }

        // A refresh asked while the flight has no aircraft yet ends at once without routes; it does not stay in progress.
        [Fact]
        public void RefreshWithoutAircraftEnds()
        {
            using (var flight = new Flight(spec => spec.AircraftState = null))
            using (var controller = flight.Destination())
            {
                Assert.Empty(Refresh(controller, RouteTypeFlags.Company));
                Assert.False(controller.IsRouteGenerationInProgress());
            }
        }

        /// <summary>A route the back-end stand-in keeps for EDDF-EDDM (its CFMU and route services answer the stored routes).</summary>
        private static void StoreCityRoute(string atcRoute)
        {
            string records = Directory.CreateDirectory(Path.Combine(SelnoTix.Tests.ASWebServices.StandIn.Folder, "data", "records")).FullName;
            if (!File.Exists(Path.Combine(records, "cityroutes.txt")) || !File.ReadAllText(Path.Combine(records, "cityroutes.txt")).Contains("EDDF;EDDM;" + atcRoute + ";"))
                File.AppendAllText(Path.Combine(records, "cityroutes.txt"), "EDDF;EDDM;" + atcRoute + ";120.0" + Environment.NewLine);
        }

        // The route service routes of the city pair come from the routes-fetcher service, asked with the
        // flight's request (the stand-in keeps who asked).
        [Fact]
        public void RefreshFetchesTheRouteServiceRoutes()
        {
            using (var flight = new Flight())
            using (var controller = flight.Destination())
            {
                SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.RegisterRoutesFetcherService(SelnoTix.Tests.ASWebServices.StandIn.Url("RoutesFetcher/"));
                StoreCityRoute("FFM UL975 TABUM");
                // the stand-in's routes of the pair (the auto-route test may have stored another)
                var routes = Refresh(controller, RouteTypeFlags.RouteService);
                Assert.Contains(routes, r => r.ATCRoute.Contains("UL975"));
                Assert.All(routes, r => Assert.Equal(ERouteSource.RouteServiceRouteSource, r.RouteSource));
                Assert.Contains(SelnoTix.Tests.ASWebServices.StandIn.Records("routesfetcher-requests"), r => r.StartsWith("EDDF;EDDM;OY-KAA;"));
            }
        }

        // The CFMU and the auto routes of the leg, asked of the controller as 112's route views add their types,
        // come from the route generation service (the CFMU ones through 047's generator) with their sources; the auto
        // routes carry the leg's rules.
        [Fact]
        public void RefreshFetchesTheCfmuAndAutoRoutes()
        {
            using (var flight = new Flight())
            using (var controller = flight.Destination())
            {
                SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.RegisterGenerateRouteService(SelnoTix.Tests.ASWebServices.StandIn.Url("GenerateRouteService"));
                StoreCityRoute("FFM UL975 TABUM");
                var cfmu = Refresh(controller, RouteTypeFlags.CFMU);
                Assert.Contains(cfmu, r => r.ATCRoute.Contains("UL975"));
                Assert.All(cfmu, r => Assert.Equal(ERouteSource.CFMURouteSource, r.RouteSource));
                // the routes the service keeps for the pair (other tests may have stored some) and the one it generates
                var auto = Refresh(controller, RouteTypeFlags.AutoRoute);
                Assert.NotEmpty(auto);
                Assert.All(auto, route => Assert.Equal((ERouteSource.AutoRouteSource, "I"), (route.RouteSource, route.FlightRules.ShortName)));
                Assert.Contains(SelnoTix.Tests.ASWebServices.StandIn.Records("generateroute-requests"), r => r.Contains(";EDDF;EDDM;"));
            }
        }

        // A reclearance-in-flight destination fetches only CFMU routes (047's generator asks the route generation
        // service); company routes are not asked for.
        [Fact]
        public void ReclearanceFlightFetchesCfmuRoutes()
        {
            using (var flight = new Flight(spec => spec.IsReclearenceFlight = true))
            using (var controller = flight.Destination())
            {
                SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.RegisterGenerateRouteService(SelnoTix.Tests.ASWebServices.StandIn.Url("GenerateRouteService"));
                StoreCityRoute("FFM UL975 TABUM");
                var routes = Refresh(controller, RouteTypeFlags.CFMU | RouteTypeFlags.Company);
                Assert.Contains(routes, r => r.ATCRoute.Contains("UL975"));
                Assert.DoesNotContain(routes, r => r.RouteSource == ERouteSource.CompanyRouteSource);
            }
        }

        /// <summary>
        /// The user's airports, navaids and SID/STAR closures (none), as FastRouting's map reads them through the installed
        /// CSV configuration: the list of CSV files in the common application data (put back on Dispose), the files in
        /// the account's company data.
        /// </summary>
        private sealed class InstalledUserCsvFiles : IDisposable
        {
            private readonly string m_List = Path.Combine(SelnoTix.Legacy.MFileLocationsManager.Instance().ProgramDataConfigurationDir(), "PPS8CSV.CSV");
            private readonly string m_Saved;

            public InstalledUserCsvFiles(ASInterfaces.UserInterfaces.IUser user)
            {
                Directory.CreateDirectory(Path.GetDirectoryName(m_List));
                m_Saved = File.Exists(m_List) ? File.ReadAllText(m_List) : null;
                File.WriteAllText(m_List, "UserApt.csv\r\nUserNav.csv\r\nSIDSTARAvlb.csv\r\n");
                string data = Directory.CreateDirectory(SelnoTix.Legacy.PPS2CBSettings.get_CompanyDataDir(user.CurrentAccount)).FullName;
                File.WriteAllText(Path.Combine(data, "UserApt.csv"), "ICAO;Name;Lat;Lon;Var;Elev;RwyL;IATA;Remarks\r\n");
                File.WriteAllText(Path.Combine(data, "UserNav.csv"), "ID;Name;Var;Lat;Lon;FL;Type;Awy\r\n");
                File.WriteAllText(Path.Combine(data, "SIDSTARAvlb.csv"), "PointTypeId;PtId;SIDSTARId;AptId;Active;FromToAPT;Rwy;DOW;ValidFrom;ValidTo;Remarks\r\n");
            }

            public void Dispose()
            {
                if (m_Saved == null)
                    File.Delete(m_List);
                else
                    File.WriteAllText(m_List, m_Saved);
            }
        }

        /// <summary>
        /// Closes FastRouting's window once it shows the flight as a dialog (its title ends in the airports), as a user does: the
        /// Route menu's Exit, clicked on the window's own thread. True when it was clicked within two minutes.
        /// </summary>
        private static System.Threading.Tasks.Task<bool> CloseFastRoutingWhenShown(string title)
        {
            return System.Threading.Tasks.Task.Run(() =>
            {
                for (int i = 0; i < 600; i++)
                {
                    Thread.Sleep(200);
                    FastRouting.frmMain main;
                    try
                    {
                        main = System.Windows.Forms.Application.OpenForms.OfType<FastRouting.frmMain>().FirstOrDefault(f => f.Modal && f.Visible && System.Text.RegularExpressions.Regex.IsMatch(f.Text, title + "$"));
                    }
                    catch (InvalidOperationException)
                    {
                        continue; // the list of forms changed while it was read
                    }
                    if (main == null)
                        continue;
                    var exit = main.MainMenuStrip.Items.OfType<System.Windows.Forms.ToolStripMenuItem>().SelectMany(m => m.DropDownItems.OfType<System.Windows.Forms.ToolStripItem>())
                        .Single(item => item.Name == "mnuExit");
                    main.BeginInvoke(new Action(() =>
                    {
                        exit.PerformClick();
                        // Mono at times leaves a modal window open that is closed from a posted call: its dialog result ends it.
                        if (!main.IsDisposed && main.Visible)
                            main.DialogResult = System.Windows.Forms.DialogResult.Cancel;
                    }));
                    return true;
                }
                return false;
            });
        }

        // FastRouting runs in this process on the flight's ini file, in an output folder inside a folder named as a
        // drive ("C:", the README's way under Mono); closing its window hands the route built on the map back in
        // ATCOUT.PPS.
        [Fact]
        public void StartFastroutingHandsBackTheRouteOfTheMap()
        {
            using (var flight = new Flight())
            using (var controller = flight.Destination())
            using (new InstalledUserCsvFiles(flight.User))
            {
                var output = new SelnoTix.Utility.ASIoUtility.ASDirectory(Path.Combine(flight.Installed.AccountPath, "C:", "FastRouting"));
                output.Create(false);
                var closed = CloseFastRoutingWhenShown(" - EDDF EDDM");
                // (no aircraft: the tests' AC6 file holds none of the cruise tables that FastRouting reads)
                new FastroutingGenerator(controller).StartFastrouting(flight.User, Guid.Empty, "EDDF", "EDDM", 350, Nav2.ValidTime, null, output, false, "", false, null,
                    new SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules.EInstrumentalFlightRules(), "FFM UL975 TABUM DCT MIQ");
                Assert.True(closed.Wait(10000) && closed.Result);
                var fields = File.ReadAllText(Path.Combine(output.Path, "ATCOUT.PPS")).Split(',');
                Assert.Equal(new[] { "FFM UL975 TABUM MIQ", " 350", " ", " " }, fields.Take(4));
                Assert.Equal(" TRUE", fields[5]);
            }
        }

        // A route to show: FastRouting runs in this process, as the helper starts it, on the show-route ini file
        // that the helper writes (into a folder named as a drive, as for building a route), and takes the route to show.
        [Fact]
        public void FastRoutingShowsTheRouteOfTheShowRouteFile()
        {
            using (var flight = new Flight())
            using (new InstalledUserCsvFiles(flight.User))
            {
                var folder = new SelnoTix.Utility.ASIoUtility.ASDirectory(Path.Combine(flight.Installed.AccountPath, "C:"));
                folder.Create(false);
                string ini = FastRoutingHelper.Instance().GenerateFastRoutingIniFile(FastRoutingHelper.FastroutingStartupMode.ShowRoute, flight.User, Guid.NewGuid(),
                    "EDDF", "EDDM", 350, Nav2.ValidTime, (SelnoTix.Domain.Aircraft.EAircraft)null, folder, false, "", "FFM UL975 TABUM", "", false, null,
                    new SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules.EInstrumentalFlightRules());
                var closed = CloseFastRoutingWhenShown("^Fastrouting -  ");
                new FastRouting.frmMain().Main(FastRoutingHelper.FastRoutingIniPath(ini));
                Assert.True(closed.Wait(10000) && closed.Result);
                Assert.Equal(PPSData.FastroutingMode.ShowRoute, PPSData.FastroutingData.StartData.StartUpMode);
                Assert.Equal("FFM UL975 TABUM", PPSData.FastroutingData.StartData.ATCRoute);
            }
        }

        // Each leg's controller takes its own airports from the flight: alternate 1 from the destination to
        // ALT1, the take-off alternate from the departure to the take-off alternate; a custom route of a leg carries
        // the leg's level.
        [Fact]
        public void EachLegHasItsAirports()
        {
            using (var flight = new Flight())
            {
                var features = ConfigurationHelper.GetConfiguration(flight.User).Features;
                using (var alternate1 = new CAlternate1RouteDataController(flight.User, flight.FlightDataController, features))
                using (var takeOff = new CTakeOffAlternateRouteDataController(flight.User, flight.FlightDataController, features))
                {
                    Assert.Equal(("EDDM", "EKCH"), (alternate1.DepartureAirport.Identifier, alternate1.DestinationAirport.Identifier));
                    Assert.Equal(("EDDF", "EGLL"), (takeOff.DepartureAirport.Identifier, takeOff.DestinationAirport.Identifier));
                    Assert.False(alternate1.IsDestinationRoutes);
                    Assert.Equal(alternate1.Flightlevel, alternate1.CreateCustomRoute().FlightLevel);
                }
                // the flight agenda's (109) controller has no flight: it fetches nothing
                var agenda = new CFlightAgendaRouteDataController(flight.User);
                Assert.Equal(RouteTypeFlags.None, agenda.RouteTypeFlags);
                Assert.False(agenda.IsRouteGenerationInProgress());
            }
        }

        // A VFR flight is never subject to NM validation, nor is a route without airports.
        [Fact]
        public void VfrFlightIsNotSubjectToNmValidation()
        {
            using (var flight = new Flight(spec => spec.FlightRules = new SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules.EVisualFlightRules()))
            using (var controller = flight.Destination())
            {
                Assert.False(controller.IsRouteSubjectToNMValidation(controller.CreateCustomRoute()));
                Assert.False(controller.IsRouteSubjectToNMValidation(null));
            }
        }

        /// <summary>The program's warning banner: the warnings the info/error controller (099) posts.</summary>
        private sealed class Banner : SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern.IObserver
        {
            public readonly List<string> Warnings = new List<string>();

            public bool Update(SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern.ISubject source, SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern.IEvent raisedEvent, EventArgs args = null)
            {
                if (args is CErrorController.Events.InfoErrorEventArgs info)
                    lock (Warnings) Warnings.Add(info.Message.ErrorString);
                return true;
            }

            public void OnExceptionoccurred(SelnoTix.Utility.ASErrorHandling.ASException ex) { }
        }

        // A variant that is no single letter or digit is refused by the route file and named to the user.
        [Fact]
        public void InvalidRouteVariantIsNamed()
        {
            using (var flight = new Flight())
            using (var controller = flight.Destination())
            {
                var banner = new Banner();
                var errors = CErrorController.CInfoErrorController.Instance;
                errors.Subscribe(banner, CErrorController.CInfoErrorController.WarningAvailable);
                try
                {
                    var route = controller.CreateCustomRoute();
                    controller.UpdateATCRouteItems(route, "FFM UL975 TABUM", false);
                    controller.SaveRouteWithTypeAndVariant(route, "A", "10", "");
                    lock (banner.Warnings)
                        Assert.Contains("Invalid route variant 10 - Max length 1 char and only 0-9 or A-Z", banner.Warnings);
                    Assert.False(controller.DoesCityPairRouteExist(route));
                }
                finally
                {
                    errors.Unsubscribe(banner);
                }
            }
        }
    }
}
