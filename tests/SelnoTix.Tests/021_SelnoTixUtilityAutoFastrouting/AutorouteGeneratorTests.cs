using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Legacy.AutorouteClasses;
using SelnoTix.NavigationDataManager;
using SelnoTix.Tests.NavigationDataManager;
using SelnoTix.Utility.AutoFastrouting;
using SelnoTix.Utility.AutoFastrouting.Exceptions;
using SelnoTix.Utility.AutoFastrouting.Model;
using SelnoTix.Utility.AutoFastrouting.Model.Interface;
using Xunit;
using SelnoTix.Domain.ASNAV.Entity;
using SelnoTix.Legacy.NavItems;
using AutorouteEndItem = SelnoTix.Utility.AutoFastrouting.Model.AutorouteEndItem;

namespace SelnoTix.Tests.AutoFastrouting
{
    // The façade over the auto-route engine (143), run on the shared NAV2 data set: EDDF to EDDM over
    // FFM, ANEKI, TABUM and MIQ (airway UL975, and the airport-to-airport route 1 "FFM UL975 MIQ"); EDDF's
    // SID ANEK1A ends at ANEKI.
    // In the installation tests' collection: the SID/STAR entities of the shared NAV2 data set cache their paths
    // unguarded, and the installation tests read the same airports' procedures.
    [Collection(SelnoTix.Tests.DomainASLocation.Installation.Collection)]
    public class AutorouteGeneratorTests
    {
        internal static AutoFastroutingInput Input() => new AutoFastroutingInput
        {
            NavDataConnectionString = Nav2.ConnectionString,
            AccountIdentifier = "ACC",
            DepartureAirportIcaoIdentifier = "EDDF", DepartureAirportLatitude = 50.033, DepartureAirportLongitude = 8.57,
            DestinationAirportIcaoIdentifier = "EDDM", DestinationAirportLatitude = 48.354, DestinationAirportLongitude = 11.786,
            DepartureTime = Nav2.ValidTime,
            AircraftCruiseSpeed = 450,
            MaxRouteDistanceFactor = 30, MaxCourseDiff = 70, ArrivalRange = 100, StarArrivalRange = 25
        };

        private sealed class Run
        {
            public readonly AutorouteGenerator Generator = new AutorouteGenerator(Input());
            public readonly List<string> Actions = new List<string>();
            public readonly List<clsRoute> Found = new List<clsRoute>();

            public Run()
            {
                Generator.Autoroute_Action += Actions.Add;
                Generator.Autoroute_RouteFound += Found.Add;
                Generator.AutoRoute(null, 350, AutorouteLimitSetting.Normal, false);
            }
        }

        private static readonly Lazy<Run> s_Run = new Lazy<Run>(() => new Run());

        private static string Legs(IEnumerable<AutorouteSegment> path) =>
            string.Join(" ", path.Select(s => s.FromPoint.Identifier + "-" + s.ToPoint.Identifier));

        // The request becomes the engine's start data: airports from NAV2 (or from the request's
        // position), via points by id, FIRs to avoid, tracks by point id, the wind method.
        [Fact]
        public void RequestBecomesStartData()
        {
            var input = Input();
            input.DestinationAirportIcaoIdentifier = "ZZZZ";
            input.CalculationMethod = CalculationMethod.ShortestTime;
            input.ViaList.Add(new AutoFastroutingPoint { PointId = 10 });
            input.NotViaList.Add(new AutoFastroutingPoint { IsPointUserDefined = true, PointId = -1, Identifier = "USR01", FIR = "EDMM", Latitude = 49.0, Longitude = 11.0 });
            input.AvoidFIR = "LKAA LOVV";
            input.PacotsData = new[] { new AutoFastroutingSRSData { Identifier = "PACOTS A", IsOTSTrack = true, Points = new[] { 12, 999, 13 }.Select(id => new AutoFastroutingSRSPoint { PointId = id, Number = id }).ToList() } };

            var data = new AutorouteGenerator(input).AutorouteStartData;
            Assert.Equal("FRA", data.ADEP.Iata);
            Assert.Equal(48.354, data.DEST.Position.Latitude, 3);
            Assert.Equal(AutorouteCalcMethod.CALVELIA, data.CalcMethod);
            Assert.Equal("ANEKI", data.ViaList.Single().Identifier);
            Assert.Equal("USR01", data.NotViaList.Single().Identifier);
            Assert.Equal("/LKAA/LOVV/", data.AvoidFIR);
            // a track point that is not in NAV2 is dropped from its track
            Assert.Equal(new[] { "FFM", "MIQ" }, data.PACOTSSRSList.Single().SRSPoints.Select(p => p.ID));
        }

        // A search runs the engine, which reports its steps and the route it found.
        [Fact]
        public void AutoRouteRunsTheEngine()
        {
            Run run = s_Run.Value;
            Assert.True(string.IsNullOrEmpty(run.Generator.ErrorString), run.Generator.ErrorString);
            Assert.Contains("Route Optimizer Solution created", run.Actions);
            Assert.Equal("EDDM", run.Found.Single().Dest.Id);
        }

        // The shortest route leaves EDDF by its SID to ANEKI (not direct to a point nearby), goes on UL975 to
        // FFM, follows route 1 to MIQ and ends at EDDM; the result carries its legs with their points and flight level.
        [Fact]
        public void ShortestRouteAndResult()
        {
            AutorouteGenerator generator = s_Run.Value.Generator;
            AutorouteRoute route = generator.GetShortestRoute();
            Assert.Equal("EDDF-ANEKI ANEKI-FFM FFM-MIQ MIQ-EDDM", Legs(route.FullPath));
            Assert.Equal(RouteConnectionType.SRS, route.FullPath[2].ConnectionType);

            RouteGenerationResult result = generator.GetRouteGenerationResult("ANEKI UL975 FFM UL975 MIQ", "EDDF", "EDDM", route.FullPath);
            Assert.Equal(new[] { "EDDF", "ANEKI", "FFM", "MIQ" }, result.RouteSegments.Select(s => s.FromPoint.Identifier));
            Assert.Equal(48.57, result.RouteSegments[2].ToPoint.Position.Latitude, 3);
            Assert.Equal(350, result.RouteSegments[2].FlightLevel.Value);
            Assert.Null(generator.GetRouteGenerationResult("", "EDDF", "EDDM", route.FullPath));
        }

        // The ATC route names the points and airways of the standard route, not its number.
        [Fact]
        public void AtcRouteOfTheShortestRoute()
        {
            AutorouteGenerator generator = s_Run.Value.Generator;
            Assert.Equal("ANEKI UL975 FFM UL975 MIQ", generator.GetATCRouteFromRoute(generator.GetShortestRoute(), NavigationDataHelper.Instance(Nav2.ConnectionString)));
            Assert.Null(generator.GetATCRouteFromRoute(null, NavigationDataHelper.Instance(Nav2.ConnectionString)));
        }

        // The search's rules: a via point is the only way out of EDDF; a via after which EDDM is out of reach gives no
        // route; a search to a waypoint runs to it (and on by EDDM's arrival route from TABUM).
        [Fact]
        public void ViaPointAndEndWaypoint()
        {
            var input = Input();
            input.ViaList.Add(new AutoFastroutingPoint { PointId = 10 });
            var generator = new AutorouteGenerator(input);
            generator.AutoRoute(null, 350, AutorouteLimitSetting.Normal, false);
            Assert.Equal("EDDF-ANEKI ANEKI-FFM FFM-MIQ MIQ-EDDM", Legs(generator.GetShortestRoute().FullPath));

            // no leg of the network leads on from TABUM
            input.ViaList[0] = new AutoFastroutingPoint { PointId = 11 };
            generator = new AutorouteGenerator(input);
            generator.AutoRoute(null, 350, AutorouteLimitSetting.Normal, false);
            Assert.Contains("unreachable", generator.ErrorString);
            Assert.Empty(generator.GetShortestRoute().FullPath);

            generator = new AutorouteGenerator(Input());
            generator.AutoRouteToWaypoint(null, new AutorouteEndItem { PointId = 11 }, 350, AutorouteLimitSetting.Normal, false);
            Assert.Equal("TABUM", generator.AutorouteStartData.EndPointID);
            Assert.Equal("EDDF-ANEKI ANEKI-TABUM TABUM-EDDM", Legs(generator.GetShortestRoute().FullPath));
        }

        // A service request converts to start data: a user-defined departure airport, via points by
        // identifier, FIRs to avoid, a user-defined start point; a request without a flight level fails.
        [Fact]
        public void ServiceRequestBecomesStartData()
        {
            var converter = new AutorouteConverter(NavigationDataHelper.Instance(Nav2.ConnectionString));
            var request = new RouteGenerationInput
            {
                IsDepartureAirportUserDefined = true,
                UserDefinedDepartureAirport = new UserAirport { Identifier = "XFRA", Position = new Position { Latitude = 50.1, Longitude = 8.6 }, Variation = 2, LongestRunwayLength = 2999.6, Iata = "XFR" },
                DestinationAirportIcao = "EDDM",
                Flightlevel = 330,
                DistanceCalculationMethod = DistanceCalculationMethod.TrueDistance,
                Aircraft = new Aircraft { AircraftType = "A320", CruiseSpeed = 440 },
                ShouldCDR2AirwaysBeConsideredAsClosed = true,
                ViaList = new List<Point> { new Point { PointIdentifier = "TABUM" }, new Point { PointIdentifier = "NOWHERE" } },
                AvoidFIRList = new List<FIR> { new FIR { Identifier = "LKAA" }, new FIR { Identifier = "LOVV" } },
                FromPoint = new Point { PointId = -1, PointIdentifier = "USR01", PointFIRIdentifier = "EDGG", PointPosition = new Position { Latitude = 50.2, Longitude = 8.9 }, IsUserDefined = true }
            };
            clsAutorouteStartData data = converter.ConvertToAutorouteStartData(Nav2.ConnectionString, request);
            Assert.Equal(3000, data.ADEP.RwyL);
            Assert.Equal("MUC", data.DEST.Iata);
            Assert.Equal(AutorouteCalcMethod.Distance, data.CalcMethod);
            Assert.Equal(330, data.Flightlevel);
            Assert.True(data.CDR2Closed);
            Assert.Equal("TABUM", data.ViaList.Single().Identifier);
            Assert.Equal("/LKAA/LOVV/", data.AvoidFIR);
            Assert.Equal(AutorouteItemType.User, data.FromItem.Type);
            Assert.Null(data.ToItem);

            request.Flightlevel = null;
            var ex = Assert.Throws<Exception>(() => converter.ConvertToAutorouteStartData(Nav2.ConnectionString, request));
            Assert.Equal("Error creating new instance of clsAutorouteStartData", ex.Message);
            request.IsDepartureAirportUserDefined = false;
            request.DepartureAirportIcao = "ZZZZ";
            Assert.Equal("Error initializing Departure Airport", Assert.Throws<Exception>(() => converter.ConvertToAutorouteStartData(Nav2.ConnectionString, request)).Message);
        }

        // Tracks handed in later replace the start data's; debug settings reach the engine.
        [Fact]
        public void TracksAndDebugOptions()
        {
            var generator = new AutorouteGenerator(Input());
            var track = new clsSRSData { Identifier = "PACOTS B" };
            generator.SetPacotsData(new[] { track });
            generator.SetPacotsData(null);
            Assert.Same(track, generator.AutorouteStartData.PACOTSSRSList.Single());
            generator.SetDebug(true);
            Assert.True(generator.AutorouteStartData.Debug);
            generator.DebugSegmentIdentifierMatch = "FFM-MIQ";
            Assert.Equal("FFM-MIQ", generator.DebugSegmentIdentifierMatch);
        }

        // Errors, also of the run's preparation: no NAV2 connection string; a leg without its points cannot become a route segment.
        [Fact]
        public void Errors()
        {
            var input = Input();
            input.NavDataConnectionString = "";
            Assert.Equal("The NavData connection string is missing", Assert.Throws<Exception>(() => new AutorouteGenerator(input)).Message);
            var converter = new AutorouteConverter(NavigationDataHelper.Instance(Nav2.ConnectionString));
            Assert.Throws<RouteGenerationException>(() => converter.ConvertToRouteSegments(new List<AutorouteSegment> { new AutorouteSegment() }));
        }
    }
}
