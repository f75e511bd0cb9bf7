/*
 * Checks the navigation domain types against small in-memory fixtures: RAD flight-level limit
 * lookup, the navaid set, autoroute path joining, longest SID/STAR selection, pseudo-waypoint
 * replacement and the NAV2 data set helpers. The private builders fill every field a test does not
 * check with fixed values, so each test states only what it asserts. Only the data set test opens
 * an Installation; the rest need no files or database.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ASConfiguration;
using SelnoTix.Domain.ASInterfaces.Entity_Interfaces;
using SelnoTix.Domain.ASNAV;
using SelnoTix.Domain.ASNAV.Entity;
using SelnoTix.Domain.ASNAV.ExtensionMethods;
using SelnoTix.Domain.ASNAV.Mediator;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Utility.ASAviationCodes.ICAO;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASUnits.Pressure;
using Xunit;

namespace SelnoTix.Tests.DomainASNAV
{
    /// <summary>
    /// Tests in one xUnit collection run one after another, so this class never runs alongside
    /// other tests that share the installation.
    /// </summary>
    [Collection(Installation.Collection)]
    public class NavigationEntityTests
    {
        /// <summary>
        /// The identifier fills two fields and every other field gets a fixed value, so points
        /// differ only in id, name and position.
        /// </summary>
        private static EPoint Point(int id, string identifier, double latitude, double longitude)
        {
            return new EPoint(id, latitude, longitude, "EKDK", "", identifier, "EK", "", "", identifier);
        }

        private static EAirport Airport(string icao)
        {
            return new EAirport(Point(1, icao, 55.6, 12.6), true, "3000", AirportTypeEnum.AIRPORT, "17", true, "");
        }

        private static SelnoTix.Domain.ASNAV.ERADFLLimit Limit(int id, string dep, string dest, int level)
        {
            // The description carries a second line starting with "Change:", so the test can check
            // that DescriptionWithoutChangeStatement drops it.
            return new SelnoTix.Domain.ASNAV.ERADFLLimit() { Id = id, DepList = dep, DestList = dest, Flightlevel = new ASFeetFlightLevel(level), Description = "Limit " + id + "\nChange: new in this edition" };
        }

        // The lowest limit whose departure and destination lists name the airports, their
        // one- or two-letter prefixes, their FIRs or ALL.
        [Fact]
        public void LowestApplicableRADLimit()
        {
            var set = new ERADFLLimitSet();
            Assert.True(set.AddRADFLLimit(Limit(1, "/EK/", "/ESSA/", 290)));
            Assert.True(set.AddRADFLLimit(Limit(2, "/ALL/", "/ESAA/", 250)));
            Assert.True(set.AddRADFLLimit(Limit(3, "/EDDF/", "/ALL/", 190)));
            // A second limit with id 3 is refused whatever its lists, so the set still holds three
            // limits.
            Assert.False(set.AddRADFLLimit(Limit(3, "/X/", "/Y/", 100)));
            var repository = new MRADFLLimitRepository(set);

            var fir = new EAirspace("ESAA", "Sweden", "0", "0", "", null);
            // Trace for EKCH (FIR EKDK) to ESSA (FIR ESAA): limit 1 matches by the prefix EK and
            // the airport ESSA at FL290, limit 2 by ALL and the FIR ESAA at FL250, and limit 3
            // fails on EDDF, so the lowest is limit 2.
            IRADFLLimit lowest = repository.GetLowestRADFLLimit(Airport("EKCH"), new EAirspace("EKDK", "Denmark", "0", "0", "", null), Airport("ESSA"), fir);
            Assert.Equal(2, lowest.Id);
            Assert.Equal("Limit 2", lowest.DescriptionWithoutChangeStatement);
            // Neither LFPG nor EGLL, their prefixes or their FIRs appear in any list, and no limit
            // says ALL on both sides, so null comes back.
            Assert.Null(repository.GetLowestRADFLLimit(Airport("LFPG"), new EAirspace("LFFF", "France", "0", "0", "", null), Airport("EGLL"), new EAirspace("EGTT", "London", "0", "0", "", null)));
            // A null departure airport gives null, not an exception.
            Assert.Null(repository.GetLowestRADFLLimit(null, fir, Airport("ESSA"), fir));
            Assert.Equal(3, repository.GetRADFLLimit(3).Id);
            Assert.Equal(3, repository.GetAllRADFLLimit().Count);
        }

        // Navaids are kept by number and found by code.
        [Fact]
        public void NavaidSetByNumberAndCode()
        {
            var set = new ENAVSet();
            // The number is the set's key: a second navaid numbered 7 is refused even though its
            // type and code differ.
            var kastrup = new ENAV_VOR(new ENAVIdentifier() { Number = 7, NAVId = new ICAONAVId("KAS"), NAVName = "Kastrup" }, new ASPoint(12.6, 55.6), 112.5, 3);
            Assert.True(set.AddNAV(kastrup));
            Assert.False(set.AddNAV(new ENAV_NDB(new ENAVIdentifier() { Number = 7, NAVId = new ICAONAVId("KA"), NAVName = "Other" }, new ASPoint(), 400, 0)));
            Assert.True(set.AddNAV(new ENAV_DME(new ENAVIdentifier() { Number = 8, NAVId = new ICAONAVId("KAS"), NAVName = "Kastrup DME" }, new ASPoint(), 112, 3)));
            // GetByName matches the code, so the VOR and the DME, both KAS, are found under
            // different numbers.
            Assert.Equal(2, set.GetByName("KAS").Count);
            Assert.Same(kastrup, set.NAVSet[7]);
            // A lower-case search string still matches the name Kastrup.
            Assert.True(kastrup.EqualsSearchString("kastrup"));
            Assert.Empty(set.GetByName("XYZ"));
        }

        // The full route is the start path joined to the route path, whose first leg is left
        // out where the start path ends at its beginning; reading it changes neither path.
        [Fact]
        public void AutorouteFullPathJoinsStartAndRoute()
        {
            EPoint a = Point(1, "AAA", 55, 10), b = Point(2, "BBB", 56, 11), c = Point(3, "CCC", 57, 12);
            var route = new AutorouteRoute(Airport("EKCH"), Airport("ESSA"))
            {
                StartPath = new List<AutorouteSegment> { new AutorouteSegment() { FromPoint = a, ToPoint = b, ConnectionType = RouteConnectionType.DCT } },
                RoutePath = new List<AutorouteSegment> { new AutorouteSegment() { FromPoint = b, ToPoint = c }, new AutorouteSegment() { FromPoint = c, ToPoint = a, ConnectionType = RouteConnectionType.SRSConnection } }
            };
            // Trace: the start path ends at BBB, where the route path begins, so the route's BBB
            // to CCC leg is dropped and the legs left start at AAA and CCC.
            Assert.Equal(new[] { "AAA", "CCC" }, route.FullPath.Select(s => s.FromPoint.Identifier));
            // True because the CCC to AAA leg uses SRSConnection.
            Assert.True(route.DoesRouteContainSRSParts);
            // A second read gives the same legs, and RoutePath still holds both, so building
            // FullPath does not remove the dropped leg.
            Assert.Equal(new[] { "AAA", "CCC" }, route.FullPath.Select(s => s.FromPoint.Identifier));
            Assert.Equal(2, route.RoutePath.Count);
            Assert.Equal(RouteConnectionType.SRSConnection, route.RoutePath[1].Clone().ConnectionType);
            // an empty route path leaves the start path alone
            route.RoutePath = new List<AutorouteSegment>();
            Assert.Equal(new[] { "AAA" }, route.FullPath.Select(s => s.FromPoint.Identifier));
        }

        private static ESIDSTAR Procedure(EAirport airport, ERunway runway, ESIDSTAR.SIDSTARType type, params EPoint[] points)
        {
            // Builds one procedure named LANGO1 whose single part serves the given runway and
            // visits the points in the order given.
            var procedure = new ESIDSTAR(airport, "LANGO1", "LANGO1", (int)type);
            var part = new ESIDSTARPart();
            part.Runway.Add(runway);
            foreach (EPoint point in points)
                part.Path.Points.Add(new ESIDSTARPoint(point, "", "", "", ""));
            procedure.AddPart(part);
            return procedure;
        }

        // The longest way through a SID ends at its farthest end point, through a STAR it
        // starts at its farthest start point; the other kind of procedure is refused.
        [Fact]
        public void LongestSIDAndSTAR()
        {
            EAirport airport = Airport("EKCH");
            var runway = new ERunway(Point(10, "RW22", 55.6, 12.6), airport, 220, 3000);
            ESIDSTAR sid = Procedure(airport, runway, ESIDSTAR.SIDSTARType.SimpleDeparture, Point(11, "CH", 55.5, 12.4), Point(12, "LANGO", 55.0, 11.0));
            // With a single part, the longest SID ends at the last point, LANGO, and keeps the
            // very runway object.
            var longestSID = sid.GetLongestSID();
            Assert.Equal("LANGO", longestSID.EndPoint.Identifier);
            Assert.Same(runway, longestSID.Runway);

            ESIDSTAR star = Procedure(airport, runway, ESIDSTAR.SIDSTARType.SimpleArrival, Point(13, "MONAK", 56.0, 13.5), Point(14, "CH", 55.5, 12.4));
            Assert.Equal("MONAK", star.GetLongestSTAR().StartPoint.Identifier);
            // A STAR asked for its longest SID, or a SID for its longest STAR, throws a plain
            // Exception.
            Assert.Throws<Exception>(() => star.GetLongestSID());
            Assert.Throws<Exception>(() => sid.GetLongestSTAR());
        }

        // Coordinate-named pseudo waypoints are replaced by the ICAO position of the one point
        // of that name; speed/level blocks and line breaks are not taken for them.
        [Fact]
        public void PseudoWaypointsBecomeIcaoPositions()
        {
            // Two points share the name 5030N, while 5020N names exactly one point.
            var helper = new PseudoWaypointHelper(new IPoint[] { Point(1, "5020N", 50.5, -20), Point(2, "5030N", 50.5, -30), Point(3, "5030N", 51, -30) });
            // N0450F350 is a speed/level block and is skipped, and the line break separates tokens
            // as a space does.
            Assert.Equal(new[] { "5020N", "5030N" }, PseudoWaypointHelper.GetAllPseudoWaypoints("N0450F350 DCT 5020N 5030N\r\nDCT N0450F350").ToArray());
            // A full latitude/longitude coordinate is not taken for a pseudo waypoint.
            Assert.Empty(PseudoWaypointHelper.GetAllPseudoWaypoints("DCT 4520N05020W DCT"));
            string icao = Point(1, "", 50.5, -20).Position.ToIcaoString();
            // 5020N becomes the ICAO position of its one point; 5030N, with two candidates, stays
            // as written.
            Assert.Equal("N0450F350 DCT " + icao + " 5030N DCT", helper.ReplacePseudoWaypoints("N0450F350 DCT 5020N 5030N DCT"));
            Assert.Equal(string.Empty, helper.ReplacePseudoWaypoints(null));
        }

        // A data set's legacy name.
        [Fact]
        public void LegacyDataSetName()
        {
            using (var installation = new Installation())
            {
                var dataSet = NAVDataHelper.GetLatestValidNAV2DataSet(new DateTime(2024, 3, 1), true);
                Assert.Equal("NAV0203202", dataSet.LegacyName());
                Assert.Equal("Data Source=127.0.0.1;Initial Catalog=NAV2402", NAVDataHelper.GetLatestValidNAV2ConnectionString(new DateTime(2024, 3, 1), true));
                // Instance caches one object per data set.
                Assert.Same(NAVDataHelper.Instance(dataSet), NAVDataHelper.Instance(dataSet));
                // LegacyName is an extension method, so it can be called on a null data set and
                // then returns an empty string.
                Assert.Equal(string.Empty, ((SelnoTix.Domain.ASInterfaces.EntityInterfaces.INAVDataSet)null).LegacyName());
            }
        }
    }
}
