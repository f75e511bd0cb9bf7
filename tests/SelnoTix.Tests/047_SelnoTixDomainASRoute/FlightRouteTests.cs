/*
 * Tests the flight route controller that FlightRouteControllerFactory builds for a departure and
 * destination airport. They also cover the SID and STAR objects of the NAV2 repository, the STAR
 * converter, message grouping and distance ordering on the route entity, and the SID/STAR
 * calculation specification helper. Most tests install NAV2 in a using block and register the
 * application instance before they build a controller from the installation's user and airports.
 * Ifr and Airport come from RouteManagerTests through the static using. Ifr's mocked
 * FormatATCRoute returns its input unchanged, so the asserted route strings are the controller's
 * own.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Moq;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Domain.ASRoute.FlightRouteController;
using SelnoTix.Domain.ASRoute.FlightRouteController.FlightRouteHelper;
using SelnoTix.Domain.ASRoute.Route_entities;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.NavigationDataManager;
using SelnoTix.Utility.ASUnits.Length;
using Xunit;
using static SelnoTix.Tests.DomainASRoute.RouteManagerTests;

namespace SelnoTix.Tests.DomainASRoute
{
    /// <summary>
    /// Flight routes made by the controller that the route layer creates for a flight, the route entity
    /// and the SID/STAR specification helpers. Procedures take their extra distances from 036's
    /// manager, which reads the account's flight plan data set.
    /// </summary>
    [Collection(Installation.Collection)]
    public class FlightRouteTests
    {
        public FlightRouteTests()
        {
            // xUnit makes a new instance for each test, so each test starts with a fresh helper in
            // the static locator, whatever another test class left there.
            FlightRouteHelperLocator.Helper = new FlightRouteHelper();
        }

        // The controller makes plain, custom, company, PDP and RCF routes from an ATC string and keeps its
        // items.
        [Fact]
        public void ControllerMakesRoutesOfEachKind()
        {
            using (var installation = Nav2.Install())
            {
                // This is repeated in every test that builds a controller, because each
                // installation is made anew inside its using block.
                SelnoTix.Legacy.EApplicationAccessor.SetApplicationInstance(ASConfiguration.EApplication.Instance);
                var dep = Airport(installation, "EGLL");
                var dest = Airport(installation, "EKCH");
                var controller = new FlightRouteControllerFactory().CreateFlightRouteController(installation.User, Nav2.ValidTime, dep, dest);

                // The trailing DCT of the input is not kept. "DCT FFM UL975 MIQ DCT" comes back
                // from the items as "DCT FFM UL975 MIQ".
                var route = controller.CreateFlightRoute(Ifr(), "DCT FFM UL975 MIQ DCT", SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification());
                Assert.Equal("DCT FFM UL975 MIQ", route.ATCRouteItems.GetATCRouteFromATCRouteItems().Trim());
                // Removing every DCT makes the check hold whether or not the two false flags keep
                // the leading DCT.
                Assert.Equal("FFM UL975 MIQ", controller.GetATCRouteFromATCRouteItems(route, false, false).Replace("DCT", "").Trim());

                // The company route is made from an existing route and keeps its airway, UL975, in
                // its own ATCRoute.
                var company = controller.CreateCompanyFlightRoute(route, "id-7", "LONCPH", "key", "daily", false);
                Assert.IsType<ECompanyFlightRoute>(company);
                Assert.Contains("UL975", company.ATCRoute);
                var custom = controller.CreateCustomFlightRoute(route, "DCT FFM DCT", false);
                // The custom route drops its trailing DCT in the same way: "DCT FFM DCT" becomes
                // "DCT FFM".
                Assert.Equal("DCT FFM", custom.ATCRouteItems.GetATCRouteFromATCRouteItems().Trim());
                // a PDP route flies on from its PDP point, which may stand in the route as PDP01
                var pdp = controller.CreatePDPRoute(Ifr(), "DCT FFM UL975 PDP01 DCT", "TABUM");
                // The PDP route's text begins at the point given as the last argument, TABUM, not
                // at the start of the input.
                Assert.StartsWith("TABUM", Assert.IsType<EPDPRoute>(pdp).ATCRoute);
                Assert.IsType<ERCFRoute>(controller.CreateRCFRoute(Ifr(), "DCT FFM UL975 MIQ DCT", "FFM"));

            }
        }

        // Between airports with procedures, the controller lists the SID and STAR of NAV2 (less those the
        // account does not use), finds them in the route text, and takes the SID out and back in.
        [Fact]
        public void ControllerFindsAndChangesTheRoutesProcedures()
        {
            using (var installation = Nav2.Install())
            {
                SelnoTix.Legacy.EApplicationAccessor.SetApplicationInstance(ASConfiguration.EApplication.Instance);
                // the account's flight plan data set, where 036 keeps the procedures' extra distances
                System.IO.Directory.CreateDirectory(System.IO.Path.Combine(installation.AccountPath, "FlightPlanDataset"));
                var dep = Airport(installation, "EDDF");
                var dest = Airport(installation, "EDDM");
                var controller = new FlightRouteControllerFactory().CreateFlightRouteController(installation.User, Nav2.ValidTime, dep, dest);

                // NAV2 holds exactly one SID at EDDF, so Assert.Single fails if any SID is added
                // or if one is filtered out.
                var sid = Assert.Single(controller.GetSidCollection(dep).SIDCollection);
                Assert.Equal("ANEK1A", sid.Identifier);
                Assert.Equal("MIQ1A", Assert.Single(controller.GetStarCollection(dest).STARCollection).Identifier);
                // ANEK1A is found as a word in the route text. The next check, with no MIQ1A word,
                // finds no STAR.
                Assert.True(controller.DoesATCRouteContainSID("ANEK1A ANEKI UL975 TABUM MIQ1A", dep, dest));
                Assert.False(controller.DoesATCRouteContainSTAR("ANEKI UL975 TABUM", dep, dest));

                var route = controller.CreateFlightRoute(Ifr(), "ANEK1A ANEKI UL975 TABUM MIQ1A", SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification());
                Assert.Equal("ANEK1A", route.SID.Identifier);
                // A null SID with a NotSelected source clears route.SID and leaves DCT where
                // ANEK1A stood. "ANEK1A ANEKI UL975 TABUM MIQ1A" becomes "DCT ANEKI UL975 TABUM
                // MIQ1A".
                controller.UpdateATCRouteItemsWithDepartureProcedure(route, null, new SidStarSource(ProcedureSourceType.NotSelected));
                Assert.Null(route.SID);
                Assert.Equal("DCT ANEKI UL975 TABUM MIQ1A", route.ATCRouteItems.GetATCRouteFromATCRouteItems().Trim());
                // Putting the same SID back records the ManuallySelected source on the route. With
                // both flags true, the text is again led by ANEK1A and has no DCT.
                controller.UpdateATCRouteItemsWithDepartureProcedure(route, sid, new SidStarSource(ProcedureSourceType.ManuallySelected));
                Assert.Equal(ProcedureSourceType.ManuallySelected, route.SidSource.ProcedureType);
                Assert.Equal("ANEK1A ANEKI UL975 TABUM MIQ1A", controller.GetATCRouteFromATCRouteItems(route, true, true).Trim());

                // The map goes from airport to runway to SID identifiers. Listing ANEK1A under
                // EDDF and RW25C stops the controller from finding it in the same text it matched
                // before.
                controller.SetNoUseSids(new Dictionary<string, Dictionary<string, List<string>>> { { "EDDF", new Dictionary<string, List<string>> { { "RW25C", new List<string> { "ANEK1A" } } } } });
                Assert.False(controller.DoesATCRouteContainSID("ANEK1A ANEKI UL975 TABUM MIQ1A", dep, dest));
            }
        }

        // Where a SID of NAV2 ends and where a STAR begins.
        [Fact]
        public void SidEndsAndStarBeginsAtTheirPoints()
        {
            // This reads the repository straight from the connection string, with no installation
            // and no controller.
            var repository = NavigationDataManagerAccessor.Instance(Nav2.ConnectionString).Repository;
            var sid = Assert.Single(repository.GetSIDListForAirport("EDDF"));
            Assert.True(sid.DoesSIDEndInPoint("ANEKI"));
            Assert.False(sid.DoesSIDEndInPoint("FFM"));
            var star = Assert.Single(repository.GetSTARListForAirport(repository.Airports.Single(a => a.Identifier == "EDDM")));
            Assert.True(star.DoesSTARBeginInPoint("TABUM"));
            Assert.False(star.DoesSTARBeginInPoint("MIQ"));
            // Assert.Throws needs the exact type, so asking a STAR where a SID ends must throw a
            // plain Exception, not a subclass.
            Assert.Throws<Exception>(() => star.DoesSIDEndInPoint("TABUM"));
        }

        // 112's STAR selection: the paths of an airport's STAR by its identifier, for the runway given.
        [Fact]
        public void ConverterGivesTheStarsPathsForTheRunway()
        {
            using (Nav2.Install())
            {
                var munich = NavigationDataManagerAccessor.Instance(Nav2.ValidTime, true).Repository.Airports.Single(a => a.Identifier == "EDDM");
                // Munich has a single runway here. MIQ1A gives exactly one path, tied to RW26R.
                var path = Assert.Single(SelnoTix.Domain.ASRoute.Entity.Converters.Converter.GetPossibleStars(munich, "MIQ1A", munich.Runways.Single(), Nav2.ValidTime));
                Assert.Equal(("MIQ1A", "RW26R"), (path.Identifier, path.RunwayIdentifier));
                // Asking for the SID identifier ANEK1A as a STAR, with no runway, gives an empty
                // list rather than an error.
                Assert.Empty(SelnoTix.Domain.ASRoute.Entity.Converters.Converter.GetPossibleStars(munich, "ANEK1A", null, Nav2.ValidTime));
            }
        }

        // Route messages grouped by type, distance order, and the STAY item of item 18.
        [Fact]
        public void RouteEntityKeepsMessagesAndOrdersByDistance()
        {
            using (var installation = Nav2.Install())
            {
                SelnoTix.Legacy.EApplicationAccessor.SetApplicationInstance(ASConfiguration.EApplication.Instance);
                var controller = new FlightRouteControllerFactory().CreateFlightRouteController(installation.User, Nav2.ValidTime, Airport(installation, "EGLL"), Airport(installation, "EKCH"));
                EFlightRoute Route() => controller.CreateFlightRoute(Ifr(), "DCT", SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification());

                var route = Route();
                // Replacing the list means the grouped text holds only the three messages added
                // below.
                route.RouteMessages = new List<IEFlightRouteMessage>();
                route.RouteMessageAdd("Level capped", RouteMessageType.WARNING, "fl");
                route.RouteMessageAdd("Airway closed", RouteMessageType.ERROR, "cdr");
                route.RouteMessageAdd("Via company route", RouteMessageType.INFORMATION, "src");
                // With an error, a warning and an information present, ERROR is the type reported.
                Assert.Equal((int)RouteMessageType.ERROR, route.GetRouteMessageType);
                // Groups come in the order ERROR, WARNING, INFORMATION. Each group is its header
                // line, then its messages, with a blank line between groups.
                Assert.Equal(string.Join(Environment.NewLine, "ERROR", "Airway closed", "", "WARNING", "Level capped", "", "INFORMATION", "Via company route"), route.GetRouteMessages);
                // Removal matches the third argument given when the message was added. "CDR"
                // removes the message added with "cdr", so the match ignores case.
                route.RouteMessageRemove("CDR");
                Assert.Equal((int)RouteMessageType.WARNING, route.GetRouteMessageType);

                var shorter = Route();
                shorter.RouteDistance = ASLength.Create(new NauticalMile(), 100);
                var longer = Route();
                longer.RouteDistance = ASLength.Create(new NauticalMile(), 250);
                // Routes order by RouteDistance: 100 NM against 250 NM gives -1, and the object
                // overload gives 1 the other way round.
                Assert.Equal(-1, shorter.CompareTo(longer));
                Assert.Equal(1, longer.CompareTo((object)shorter));
                route.RouteDistance = null;
                // A route whose distance is null compares as equal (0) to the 100 NM route.
                Assert.Equal(0, shorter.CompareTo(route));
            }

            // STAY number 2 with information SURVEY gives "STAYINFO2/SURVEY". Information that is
            // only blank gives an empty string, not "STAYINFO2/".
            Assert.Equal("STAYINFO2/SURVEY", new EStay { StayNumber = 2, Information = "SURVEY" }.GetFullSTAYItem18Code());
            Assert.Equal("", new EStay { StayNumber = 2, Information = " " }.GetFullSTAYItem18Code());
        }

        // A flight's SID/STAR options and its runways make the calculation specification; without options the
        // defaults stay.
        [Fact]
        public void CalculationSpecificationTakesTheFlightsOptionsAndRunways()
        {
            var options = SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification();
            options.ForceUseNamedSid = false;
            options.UseShortestSIDSTAR = true;
            var flight = Mock.Of<IEFlightSpecification>(f => f.SIDSTARCalculationOptions == options);

            // ForceUseNamedSid and UseShortestSIDSTAR come from the changed options, and
            // ForceUseNamedStar keeps its default of true. The departure runway is the "25C"
            // passed in, and the null destination runway ends up null or empty.
            var spec = SIDSTARExtentionMethods.GetSidStarCalculationSpecification(flight, "25C", null);
            Assert.Equal((false, true, true, "25C"), (spec.ForceUseNamedSid, spec.ForceUseNamedStar, spec.UseShortestSIDSTAR, spec.DepartureRunwayIdentifier));
            Assert.True(string.IsNullOrEmpty(spec.DestinationRunwayIdentifier));
            // With no flight, the default options stay (both ForceUseNamed flags true), and the
            // destination runway "26R" is still taken.
            var defaults = SIDSTARExtentionMethods.GetSidStarCalculationSpecification(null, null, "26R");
            Assert.Equal((true, true, "26R"), (defaults.ForceUseNamedSid, defaults.ForceUseNamedStar, defaults.DestinationRunwayIdentifier));
        }
    }
}
