using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Moq;
using SelnoTix.Business.Configuration;
using SelnoTix.Business.Logic.Aviation.Route;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Domain.ASRoute.FlightRouteController;
using SelnoTix.Domain.ASRoute.FlightRouteController.FlightRouteHelper;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.NavigationDataManager;
using Xunit;

namespace SelnoTix.Tests.DomainASRoute
{
    /// <summary>
    /// The route manager of a user as the application resolves it, its route sources: company routes of the
    /// account's PPSRoute.pps, standard routes of NAV2, recently filed AMEXSY routes, US preferred
    /// routes and the optimized route of a crew-briefing flight, from the back-end stand-in. The flight rules
    /// and the flight specification are 036's (not built yet): mocks stand for them.
    /// </summary>
    [Collection(Installation.Collection)]
    public class RouteManagerTests
    {
        internal static IEFlightRules Ifr()
        {
            var rules = new Mock<IEFlightRules>();
            rules.Setup(r => r.Clone()).Returns(() => rules.Object);
            rules.Setup(r => r.FormatATCRoute(It.IsAny<string>())).Returns<string>(s => s);
            rules.SetupGet(r => r.ShortName).Returns("I");
            rules.SetupProperty(r => r.Flightlevel);
            return rules.Object;
        }

        internal static IAirport Airport(Installation installation, string icao) =>
            AirportManager.GetInstance(Nav2.ValidTime, installation.User).GetAirportByICAO(icao);

        private static PPSData.clsStoredRoute Stored(IELegacyRoute route) => ((ELegacyRoute)route).OldRoute;

        internal static MRouteManager Manager(Installation installation)
        {
            FlightRouteHelperLocator.Helper = new FlightRouteHelper();
            SelnoTix.Legacy.EApplicationAccessor.SetApplicationInstance(ASConfiguration.EApplication.Instance);
            return Assert.IsType<MRouteManager>(ASConfiguration.EApplication.UserInstance(installation.User).RouteManager);
        }

        // The user's route manager reads the company routes of the city pair; "Y" gives them all, an FMS id
        // only its route.
        [Fact]
        public void CompanyRoutesOfTheCityPairBecomeFlightRoutes()
        {
            using (var installation = Nav2.Install())
            {
                var manager = Manager(installation);
                WithCompanyRouteFolder(installation, () =>
                {
                    var repository = manager.GetCompanyRouteRepository(installation.User);
                    // Heathrow and Copenhagen have no procedures in NAV2: the procedures' extra distances are 036's
                    repository.CreateRoute(new ClsRouteListItem { Adep = "EGLL", Dest = "EKCH", RouteName = "LONCPH", RouteType = "A", RouteVariant = "1", Flightlevel = "310", Route = "DCT FFM UL975 MIQ DCT" });
                    repository.CreateRoute(new ClsRouteListItem { Adep = "EGLL", Dest = "EKCH", RouteName = "LONCPH", RouteType = "B", RouteVariant = "1", Flightlevel = "250", Route = "DCT" });
                    repository.CreateRoute(new ClsRouteListItem { Adep = "EKCH", Dest = "EGLL", RouteName = "CPHLON", Flightlevel = "300", Route = "DCT" });
                    var dep = Airport(installation, "EGLL");
                    var dest = Airport(installation, "EKCH");
                    var none = new Dictionary<string, List<string>>();
                    var spec = SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification();

                    // the aircraft is 024's as the flight (036) hands it on: only its route type is read
                    var anyType = Mock.Of<IEAircraft>(a => a.RouteType == "");
                    var all = manager.GetCompanyRoutes(anyType, Nav2.ValidTime, dep, dest, Ifr(), "Y", spec, none, none);

                    Assert.Equal(2, all.Count);
                    var first = Assert.IsType<ECompanyFlightRoute>(all.First(r => r.FlightLevel == 310));
                    Assert.Equal("DCT FFM UL975 MIQ", first.ATCRoute.Trim());
                    Assert.Equal(ERouteSource.CompanyRouteSource, first.RouteSource);
                    var one = Assert.Single(manager.GetCompanyRoutes(anyType, Nav2.ValidTime, dep, dest, Ifr(), ((ECompanyFlightRoute)all.Last()).ComputedFmsId, spec, none, none));
                    Assert.Equal(all.Last().FlightLevel, one.FlightLevel);
                    Assert.Equal(250, Assert.Single(manager.GetCompanyRoutes(Mock.Of<IEAircraft>(a => a.RouteType == "B"), Nav2.ValidTime, dep, dest, Ifr(), "Y", spec, none, none)).FlightLevel);
                    Assert.Empty(manager.GetCompanyRoutes(anyType, Nav2.ValidTime, dep, dest, Ifr(), "", spec, none, none));
                    Assert.Null(manager.SelectShortestCompanyRoute(all.Cast<ECompanyFlightRoute>().ToList(), null));
                });
            }
        }

        // A route saved by the route editor is validated against NAV2; a valid one (here into the STAR MIQ1A, no
        // runway given) takes the cycle and its distance, an invalid one its error, and a route that was valid and now
        // fails is marked so.
        [Fact]
        public void EditorSavesAndValidatesCompanyRoutes()
        {
            using (var installation = Nav2.Install())
            {
                Manager(installation);
                WithCompanyRouteFolder(installation, () =>
                {
                    var user = installation.User;
                    var cycle = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data().GetMostRecentValidNAVDataSet(Nav2.ValidTime);
                    var route = new ClsRouteListItem { Adep = "EDDF", Dest = "EDDM", RouteName = "FRAMUC", Flightlevel = "300", Route = "FFM UL975 TABUM", STARIdent = "MIQ1A" };
                    route.RouteUniqueId = CompanyRoutesEditorManager.CreateRoute(user, CompanyRoutesEditorProgramAccessTypes.CompanyRoutesEditorInWindow, route);

                    CompanyRoutesEditorManager.ValidateRoute(user, CompanyRoutesEditorProgramAccessTypes.CompanyRoutesEditorInWindow, route, cycle, false);
                    Assert.Equal((false, "2402", ""), (route.Failed, route.ValidForNAVCycle, route.ValidateError));
                    Assert.True(route.Dist > 100);
                    Assert.Equal(CompanyRouteValidateStates.ValidToError, CompanyRouteValidationStateHandler.GetValidationState(route, null, cycle));

                    CompanyRoutesEditorManager.ValidateRoute(user, CompanyRoutesEditorProgramAccessTypes.CompanyRoutesEditorInWindow, route, cycle, "FFM UL999 MIQ", null, false);
                    Assert.Equal((true, true), (route.Failed, !string.IsNullOrEmpty(route.ValidateError)));
                    CompanyRoutesEditorManager.UpdateRoute(user, CompanyRoutesEditorProgramAccessTypes.CompanyRoutesEditorInWindow, route);
                    Assert.Contains("FFM UL975 TABUM", File.ReadAllText(Path.Combine(installation.AccountPath, "CompanyRouteDataset", "PPSRoute.pps")));
                });
            }
        }

        /// <summary>The account's route folder and corporate settings as the installation leaves them, and its configuration.</summary>
        internal static void WithCompanyRouteFolder(Installation installation, Action test)
        {
            var user = installation.User;
            Directory.CreateDirectory(Path.Combine(installation.AccountPath, "CompanyRouteDataset"));
            File.WriteAllText(Path.Combine(Directory.CreateDirectory(Path.Combine(installation.AccountPath, "Configuration")).FullName, "CorporateSettings.xml"),
                "<CorporateSettings><SettingsDivision Name=\"Features\"><Setting Key=\"RouteDatabaseLocking\" Value=\"0\"/></SettingsDivision></CorporateSettings>");
            WebServiceFactoryFacade.RegisterTokenService(StandIn.Url("TokenService"));
            Config.Initialize(new ConfigurationPrerequisites(new DirectoryInfo(installation.SharedPath), StandIn.Url("WebConfigurations"),
                Directory.CreateDirectory(Path.Combine(installation.SharedPath, "cache"))));
            try
            {
                ForgetAccounts();
                test();
            }
            finally
            {
                ForgetAccounts();
                Config.ResetUserConfiguration(new User(user.UserNameString, user.Password, new Account("EDDF")));
            }
        }

        /// <summary>
        /// The editor manager keeps each account's route folder and settings for the life of the program; every test
        /// installs the account anew in a folder of its own, so the manager forgets the accounts before and after.
        /// </summary>
        private static void ForgetAccounts()
        {
            foreach (var field in typeof(CompanyRoutesEditorManager).GetFields(System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance))
                (field.GetValue(CompanyRoutesEditorManager.Instance) as System.Collections.IDictionary)?.Clear();
        }

        // Standard routes are the airport-to-airport SRS routes of the newest valid NAV2 data set.
        [Fact]
        public void StandardRoutesComeFromNav2()
        {
            using (var installation = Nav2.Install())
            {
                var manager = Manager(installation);
                var route = Assert.Single(manager.GetStandardRouteRepository(new MGlobalLocation()).GetAllRoutes(Nav2.ValidTime).Routes);
                Assert.Equal(("EDDF", "EDDM"), (route.Adep, route.Dest));
                Assert.Contains("UL975", route.Route);
            }
        }

        // The route generation service's routes of the city pair, at most the number asked, at the requested level;
        // a reply that names an error becomes the route layer's CFMU validation error.
        [Fact]
        public void CfmuRoutesComeFromTheRouteGenerationService()
        {
            using (var installation = Nav2.Install())
            {
                var manager = Manager(installation);
                WebServiceFactoryFacade.RegisterGenerateRouteService(StandIn.Url("GenerateRouteService"));
                var aircraft = Mock.Of<IEAircraft>(a => a.TailNumber == "OYKAA" && a.Type == Mock.Of<IEAircraftType>(t => t.ICAOId == "B738"));
                IAirport Arlanda(string icao) => new SelnoTix.NavigationDatabase.Entity.EAirport(
                    new SelnoTix.NavigationDatabase.Entity.EPoint(1, 59.65, 17.92, "ESAA", "", icao, icao, "", "", "Arlanda"), true, "3300", AirportTypeEnum.AIRPORT, "137", true, "ARN");

                var routes = manager.GetCFMURoutes(Airport(installation, "EKCH"), Arlanda("ESSA"), aircraft, Ifr(), null, 310, Nav2.ValidTime, 2);

                Assert.Equal(new[] { "DCT NEXEN DCT", "SVD1C SVD DCT" }, routes.Select(r => Stored(r).Route.Trim()));
                Assert.All(routes, r => Assert.Equal(("EKCH", "ESSA", "310"), (Stored(r).Adep, Stored(r).Dest, Stored(r).FL)));
                var error = Assert.Throws<ASCFMUValidationException>(() => manager.GetCFMURoutes(Airport(installation, "EKCH"), Arlanda(""), aircraft, Ifr(), null, 310, Nav2.ValidTime));
                Assert.Equal("The departure and the destination airport must be given.", error.Message);
            }
        }

        // Recently filed, US preferred and optimized routes from the back-end stand-in.
        [Fact]
        public void SuggestedRoutesComeFromTheServices()
        {
            using (var installation = Nav2.Install())
            {
                var manager = Manager(installation);
                WebServiceFactoryFacade.RegisterAMEXSYService(StandIn.Url("AMEXSYService"));
                WebServiceFactoryFacade.RegisterUSRouteService(StandIn.Url("USRouteService"));
                WebServiceFactoryFacade.RegisterPPSToCrewBriefingService(StandIn.Url("PPSToCrewBriefingService"));
                var dispatcher = new SelnoTix.Domain.Users.EUser(3, new SelnoTix.Domain.Configurations.Entity.Users.EUserName("dispatch1"), "secret3", new SelnoTix.Domain.Users.EAccount(2, "EKCH", "PPS-CARGO", new SelnoTix.Utility.ASIoUtility.ASDirectory(Path.GetTempPath()), false));

                // filed three times on two routes; the one at FL400 lies outside 280 +- 50, the distance comes from NAV2
                var validator = new RouteValidator(new NavLookup.NavLookupService(Nav2.ConnectionString));
                var filed = manager.GetRecentlyFiledRoutes(validator, "EDDF", "EDDM", dispatcher, 280, new DateTime(2024, 3, 1), null);
                var recent = Stored(Assert.Single(filed));
                Assert.Equal(("F310", "FFM UL975 MIQ"), (recent.FL, recent.Route));
                Assert.True(recent.Distance > 100);
                Assert.Empty(manager.GetRecentlyFiledRoutes(validator, "EDDF", "EDDM", dispatcher, 280, new DateTime(2024, 2, 27), null));

                var us = manager.GetUSRoutes(Mock.Of<IAirport>(a => a.Identifier == "KJFK"), Mock.Of<IAirport>(a => a.Identifier == "KLAX"));
                Assert.Equal(new[] { "180", "240" }, us.Select(r => Stored(r).MinFL));
                Assert.Equal(("KJFK", "390"), (Stored(us[1]).Adep, Stored(us[1]).MaxFL));

                var flight = new Mock<IEFlightSpecification>();
                flight.SetupGet(f => f.User).Returns(dispatcher);
                flight.SetupGet(f => f.CrewBriefingId).Returns(7301);
                flight.SetupGet(f => f.DepartureAirport).Returns(Mock.Of<IAirport>(a => a.Identifier == "EDDF"));
                flight.SetupGet(f => f.DestinationAirport).Returns(Mock.Of<IAirport>(a => a.Identifier == "EDDM"));
                flight.SetupGet(f => f.Flightlevel).Returns(280);
                var optimized = Stored(Assert.Single(manager.GetOptimizedRoutes(flight.Object)));
                Assert.Equal(("F330", "FFM UL975 MIQ", 2, "EDDM"), (optimized.FL, optimized.Route, optimized.OptimizedRouteId, optimized.Dest));
                flight.SetupGet(f => f.CrewBriefingId).Returns(7302);
                Assert.Empty(manager.GetOptimizedRoutes(flight.Object));
            }
        }
    }
}
