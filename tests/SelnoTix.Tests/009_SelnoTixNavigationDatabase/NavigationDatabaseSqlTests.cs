/*
 * Builds one NAV2 SQL Server database from the schema script, filled with a small hand-made data
 * set around Frankfurt and Munich. The tests then check what NavigationManager and its repository
 * load from it: airports, runways, waypoints, navaids, an airway, airspace shapes, DCT segments
 * and SID/STAR procedures. The database and the manager both sit behind static Lazy fields. The
 * first test that touches either one creates the database, and every later test reads the same
 * rows and the same repository. The ids in the insert statements refer to each other, and the
 * assertions depend on those exact values.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using Microsoft.SqlServer.Types;
using Moq;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Foundation;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Tests.SqlServerStandIn;
using Xunit;

namespace SelnoTix.Tests.NavigationDatabase
{
    /// <summary>
    /// 009's database jobs against the SQL Server stand-in: a NAV2 database made from 009's schema script,
    /// with a few airports, waypoints, an airway, procedures and DCT segments around Frankfurt and Munich.
    /// </summary>
    public class NavigationDatabaseSqlTests
    {
        /// <summary>
        /// Lazy&lt;T&gt; runs CreateNav2 once, on first access, and its default mode lets only one
        /// thread run it even when tests start together.
        /// </summary>
        private static readonly Lazy<string> s_Nav2 = new Lazy<string>(CreateNav2);
        /// <summary>
        /// Reading the connection string forces s_Nav2 first, so the database exists before the
        /// manager loads from it.
        /// </summary>
        private static readonly Lazy<NavigationManager> s_Manager = new Lazy<NavigationManager>(() => new NavigationManager(SqlServer.ConnectionString(s_Nav2.Value)));

        private static string CreateNav2()
        {
            string db = SqlServer.NewDatabase("NAV2", "009_SelnoTixNavigationDatabase/database/NAV2.sql");
            // Parameters are passed as alternating names and values, as in "@Id", id.
            void Sql(string sql, params object[] p) => SqlServer.Execute(db, sql, p);
            // Every point gets UIR EDUU and ICAO ED, and its identifier also serves as its name;
            // the FIR follows longitude, so ANEKI at 8.9E gets EDGG and TABUM at 10.2E gets EDMM.
            void Point(int id, string ident, double lat, double lon) =>
                Sql("INSERT INTO [dbo].[Point] (Id, Latitude, Longitude, FIR, UIR, Identifier, ICAO, Name) VALUES (@Id, @Lat, @Lon, @FIR, 'EDUU', @Ident, 'ED', @Ident)",
                    "@Id", id, "@Lat", lat, "@Lon", lon, "@FIR", lon < 10 ? "EDGG" : "EDMM", "@Ident", ident);

            // The position factor 100 and version 7.1 are the values
            // NavigationManagerLoadsTheNav2DataSet reads back.
            Sql("INSERT INTO SystemParameters (Id, positionfactor, ValidFrom, ValidTo, ProductionToolVersion) VALUES (1, @Factor, @From, @To, @Version)",
                "@Factor", (short)100, "@From", new DateTime(2026, 11, 26), "@To", new DateTime(2026, 12, 24), "@Version", "7.1");
            // Point ids 1 to 4 are the airports and their runway points, and 10 to 13 are the
            // enroute fixes; the later tables refer to these ids.
            Point(1, "EDDF", 50.033, 8.570); Point(2, "RW25C", 50.040, 8.587);
            Point(3, "EDDM", 48.354, 11.786); Point(4, "RW26R", 48.363, 11.818);
            Point(10, "ANEKI", 49.900, 8.900); Point(11, "TABUM", 49.500, 10.200); Point(12, "FFM", 50.054, 8.637); Point(13, "MIQ", 48.570, 11.600);
            // The airports sit on points 1 and 3, and the longest runway is stored as text.
            Sql("INSERT INTO Airport (Id, Point, IFR, AirportOfEntry, LongestRunway, AirportType, AirportElevation, IATA) VALUES (1, 1, 1, 1, '130', 0, 364, 'FRA'), (2, 3, 1, 0, '131', 0, 1487, 'MUC')");
            // Frankfurt's bearing goes in as a parameter and is read back as 249.5 degrees.
            Sql("INSERT INTO Runway (Id, Airport, Point, Bearing, Length) VALUES (1, 1, 2, @Bearing, 13123), (2, 2, 4, 263.0, 13123)", "@Bearing", 249.5);
            // The waypoints sit on points 10 and 11, and the repository keys them by point id,
            // which is why Waypoints[11] finds TABUM.
            Sql("INSERT INTO Waypoint (Id, Point, WaypointType, UsageType) VALUES (1, 10, 'W', 2), (2, 11, 'W', 2)");
            // Status 1 on TABUM is read as EntryOnly.
            Sql("INSERT INTO PointFRAStatus (Id, Point, FRAStatus) VALUES (1, 11, 1)");
            // FFM and MIQ become VORs, keyed by their point ids 12 and 13.
            Sql("INSERT INTO VHFNavaid (Id, Point, VHFType, IsVOR) VALUES (1, 12, 1, 1), (2, 13, 1, 1)");
            Sql("INSERT INTO Airway (Id, Identifier, AreaCode) VALUES (7, 'UL975', 'EUR')");
            // UL975 runs FFM, ANEKI, TABUM, MIQ with orders 1, 2 and 5; the gap in the orders and
            // the top segment id 23 drive the next-id checks at the end.
            Sql("INSERT INTO AirwaySegment (Id, Airway, [From], [To], Direction, Level, MaxFlightLevel, MinFlightLevel, MinFlightLevelReverse, RouteType, CruiseTable, [Order]) VALUES " +
                "(21, 7, 12, 10, 0, 2, '460', '100', '100', 0, 'EE', 1), (22, 7, 10, 11, 0, 2, '460', '100', '100', 0, 'EE', 2), (23, 7, 11, 13, 0, 2, '460', '100', '100', 0, 'EE', 5)");
            // SID ANEK1A from EDDF runway 25C to ANEKI, STAR MIQ1A into EDDM from TABUM
            Sql("INSERT INTO SIDSTAR (Id, Airport, Identifier, Arinc424Identifier, Type) VALUES (1, 1, 'ANEK1A', 'ANEK1A', @Sid), (2, 2, 'MIQ1A', 'MIQ1A', @Star), (3, 1, 'TOBAK2B', 'TOBAK2B', @Sid)",
                "@Sid", (int)ESIDSTAR.SIDSTARType.SimpleDeparture, "@Star", (int)ESIDSTAR.SIDSTARType.SimpleArrival);
            Sql("INSERT INTO SIDSTARPart (Id, Identifier, Type, TransitionType, ByATC, JetProp) VALUES (1, 'ANEK1A', 0, 5, 0, 0), (2, 'MIQ1A', 1, 4, 0, 0), (3, 'TOBAK2B', 0, 5, 0, 0)");
            // TOBAK2B also flies part 1, which the load reads right after ANEK1A's part 1
            Sql("INSERT INTO SIDSTARComposite (Id, SIDSTAR, SIDSTARPart) VALUES (1, 1, 1), (2, 2, 2), (3, 3, 3), (4, 3, 1)");
            // Rows 1 and 6 both sit on the RW25C point and rows 2 and 7 on FFM, so each part has
            // its own rows for the fixes it shares.
            Sql("INSERT INTO SIDSTARPoint (Id, Point, DescCode) VALUES (1, 2, 'G'), (2, 12, 'V'), (3, 10, 'E'), (4, 11, 'E'), (5, 13, 'V'), (6, 2, 'G'), (7, 12, 'V')");
            // Part 1 runs RW25C, FFM, ANEKI; part 2 runs TABUM, MIQ; part 3 runs RW25C, FFM; each
            // follows its Order column.
            Sql("INSERT INTO SIDSTARPartPathComposite (Id, SIDSTARPart, SIDSTARPoint, [Order]) VALUES (1, 1, 1, 1), (2, 1, 2, 2), (3, 1, 3, 3), (4, 2, 4, 1), (5, 2, 5, 2), (6, 3, 6, 1), (7, 3, 7, 2)");
            // Parts 1 and 3 depart from runway 1 (RW25C), and part 2 arrives at runway 2 (RW26R).
            Sql("INSERT INTO SIDSTARPartRunwayComposite (Id, SIDSTARPart, Runway) VALUES (1, 1, 1), (2, 2, 2), (3, 3, 1)");
            Sql("INSERT INTO DepPoints (Id, Airport, Point) VALUES (1, 1, 10)");
            Sql("INSERT INTO DCTSegmentCategory (CategoryId, DCTSegmentsCategory) VALUES (1, 'FRA')");
            Sql("INSERT INTO DCTSegmentsTypes (DCTTrackType, DCTTrackTypeName, Description, DCTSegmentCategory) VALUES (4, 'FRA DCT', 'Free route', 1)");
            // The third row has a NULL FIR and does not appear in FIRList.
            Sql("INSERT INTO DCTSegmentsFIR (Id, DCTSegmentTypeId, DCTSegmentFIR) VALUES (1, 4, 'EDGG'), (2, 4, 'EDMM'), (3, 4, NULL)");
            // Segment 1 runs ANEKI to MIQ at FL 245-660 and segment 2 runs FFM to TABUM at FL
            // 100-240; segment 3 leaves the EDDF airport point (FromAirport 1) for TABUM at FL
            // 0-300.
            Sql("INSERT INTO DCTSegments (Id, Type, [From], [To], FromAirport, ToAirport, MinFlightLevel, MaxFlightLevel) VALUES " +
                "(1, 4, 10, 13, 0, 0, 245, 660), (2, 4, 12, 11, 0, 0, 100, 240), (3, 4, 1, 11, 1, 0, 0, 300)");
            // FIR Langen (EDGG) west of 10E, its geography columns sent as SqlGeography parameters
            SqlParameter Shape(string wkt) => new SqlParameter { SqlDbType = SqlDbType.Udt, UdtTypeName = "geography", Value = SqlGeography.Parse(wkt) };
            // The smaller polygon lies inside the main one and the buffered one lies around it, so
            // their areas rank smaller, main, buffered.
            Sql("INSERT INTO Airspace (Id, ICAOCode, Name, FIRUpperLimitFl, UIRLowerLimitFl, UIRUpperLimitFl, AirspaceAddress, AirspaceType, SQLGeography, SmallerSQLGeography, BufferedSQLGeography) " +
                "VALUES (1, 'EDGG', 'LANGEN', 245, 245, 660, 'EDGGZQZX', 0, @Shape, @Smaller, @Buffered)",
                "@Shape", Shape("POLYGON((7 49, 10 49, 10 51, 7 51, 7 49))"), "@Smaller", Shape("POLYGON((7.1 49.1, 9.9 49.1, 9.9 50.9, 7.1 50.9, 7.1 49.1))"),
                "@Buffered", Shape("POLYGON((6.9 48.9, 10.1 48.9, 10.1 51.1, 6.9 51.1, 6.9 48.9))"));
            // The returned name is what SqlServer.ConnectionString turns into a connection.
            return db;
        }

        [Fact]
        public void NavigationManagerLoadsTheNav2DataSet()
        {
            NavigationRepository repository = s_Manager.Value.Repository;

            Assert.Equal(new[] { "EDDF", "EDDM" }, repository.Airports.Select(a => a.Identifier).OrderBy(i => i));
            EAirport frankfurt = repository.Airports.Single(a => a.Identifier == "EDDF");
            // Stored in degrees and read back in radians: 50.033 × π/180 ≈ 0.873241.
            Assert.Equal(50.033 * Math.PI / 180, frankfurt.Position.LatitudeInRadians, 6);
            Assert.Equal("FRA", frankfurt.IATA);
            ERunway runway = repository.Runways.Single(r => r.Identifier == "RW25C");
            // Assert.Same checks that the runway links to the repository's own Frankfurt object.
            Assert.Same(frankfurt, runway.Airport);
            Assert.Equal(249.5, runway.Bearing.Degree, 6);
            Assert.Equal(new[] { "ANEKI", "TABUM" }, repository.Waypoints.Values.Select(w => w.Identifier).OrderBy(i => i));
            Assert.Equal(EPoint.FRAStatusType.EntryOnly, repository.Waypoints[11].FreeRouteAirspaceStatus);
            Assert.True(repository.VHFNavaids[12].isVOR);
            EAirway airway = repository.Airways.Single();
            Assert.Equal("UL975", airway.Identifier);
            // Segments come back in their Order column, so the From fixes read FFM, ANEKI, TABUM.
            Assert.Equal(new[] { "FFM", "ANEKI", "TABUM" }, airway.Segments.Select(s => s.From.Identifier));
            Assert.Equal(100, repository.PositionFactor);
            Assert.Equal("7.1", repository.ProductionToolVersion());
            EAirspace langen = repository.Airspaces.Single();
            Assert.Equal("LANGEN", langen.Name);
            // SqlGeography.Point takes latitude, longitude and SRID 4326; EDDF at 8.57E lies
            // inside the 7-10E polygon, and EDDM at 11.786E does not.
            Assert.True(langen.Shape.STContains(SqlGeography.Point(50.033, 8.570, 4326)).Value);
            Assert.False(langen.Shape.STContains(SqlGeography.Point(48.354, 11.786, 4326)).Value);
            Assert.True(langen.BufferedShape.STArea().Value > langen.SmallerShape.STArea().Value);
        }

        [Fact]
        public void ImportFailsOnADatabaseWithoutTheNav2Tables()
        {
            string empty = SqlServer.NewDatabase("EMPTY");
            // Any exception passes, since only the failure of the load is checked.
            Assert.ThrowsAny<Exception>(() => new NavigationManager(SqlServer.ConnectionString(empty)));
        }

        [Fact]
        public void DctSegmentsAreLoadedWithTheirTypeAndFilteredByFlightLevelAndBox()
        {
            NavigationRepository repository = s_Manager.Value.Repository;

            DCTSegmentType type = repository.GetAllDctSegmentTypes().Single();
            Assert.Equal("FRA", type.Category.CategoryName);
            // Only the two non-null FIRs of type 4 are listed.
            Assert.Equal(new[] { "EDGG", "EDMM" }, type.FIRList);
            List<DCTEdge> all = repository.GetAllDCTSegments();
            Assert.Equal(3, all.Count);
            Assert.All(all, d => Assert.Equal(4, d.DCTType.TypeId));

            // FL 300 is inside segments 1 (245-660) and 3 (0-300), not 2 (100-240); the box 48-51N 8-12E holds all points.
            var atFl300 = repository.GetDCTSegmentsWithinLimits(type, 300, 48, 8, 51, 12).ToList();
            Assert.Equal(new[] { "ANEKI-MIQ", "EDDF-TABUM" }, atFl300.Select(d => d.From.Identifier + "-" + d.To.Identifier).OrderBy(s => s));
            // A box that leaves out Munich (east of 11E) drops ANEKI-MIQ.
            Assert.Equal(new[] { "EDDF" }, repository.GetDCTSegmentsWithinLimits(type, 300, 48, 8, 51, 11).Select(d => d.From.Identifier));
            // Airport segments: those leaving EDDF.
            DCTEdge fromFrankfurt = repository.GetAirportDCTSegmentsWithinLimits(type, 200, "EDDF", null, 48, 8, 51, 12).Single();
            // At FL 200, segment 3 (FL 0-300) is the single airport segment returned, and it runs
            // to TABUM.
            Assert.Equal("TABUM", fromFrankfurt.To.Identifier);
            Assert.Equal("EDDF", fromFrankfurt.FromAirport.Identifier);
        }

        [Fact]
        public void ProcedureListsForAnAirportComeWithTheirPathsAndRunways()
        {
            NavigationRepository repository = s_Manager.Value.Repository;

            var sids = repository.GetSIDListForAirport("EDDF").ToList();
            // Both EDDF SIDs are returned, sorted so that load order does not matter.
            Assert.Equal(new[] { "ANEK1A", "TOBAK2B" }, sids.Select(s => s.Identifier).OrderBy(i => i));
            ESIDSTAR anek = sids.Single(s => s.Identifier == "ANEK1A");
            Assert.Equal("RW25C", anek.RunwayConnections.Single().Identifier);
            // The complete path for the runway connection is part 1's points in their Order.
            Assert.Equal(new[] { "RW25C", "FFM", "ANEKI" }, anek.GetCompletePaths(anek.RunwayConnections.Single()).Single().Points.Select(p => p.Identifier));
            Assert.Equal("ANEKI", anek.EnroutePoints.Single().Identifier);

            // A procedure excluded for the runway is left out.
            var noUse = new Dictionary<string, List<string>> { { "RW25C", new List<string> { "TOBAK2B" } } };
            // The exclusion map lists TOBAK2B under RW25C, and RW25C is the runway asked for, so
            // only ANEK1A remains.
            Assert.Equal("ANEK1A", repository.GetSIDListForAirport("EDDF", noUse, false, "RW25C").Single().Identifier);

            ESIDSTAR star = repository.GetSTARListForAirport("EDDM").Single();
            Assert.Equal("MIQ1A", star.Identifier);
            Assert.Equal("TABUM", star.EnroutePoints.Single().Identifier);
            // No approach rows were inserted, so the list is empty.
            Assert.Empty(repository.GetApproachListForAirport("EDDM"));
            Assert.Equal("ANEKI", repository.GetDepPointsForAirport("EDDF").Single().Identifier);
        }

        [Fact]
        public void ABlankRunwayLeavesOutProceduresExcludedForAnyRunway()
        {
            NavigationRepository repository = s_Manager.Value.Repository;
            var specifier = new ProcedureSpecifier(repository);
            // Each SID is expanded into its wrappers before the specifier chooses among them.
            specifier.SetSidCollection(repository.GetSIDListForAirport("EDDF").SelectMany(s => s.GetAllSidStarWrappers()).ToList());
            var route = new Route("ANEKI UL975 TABUM", "EDDF", "EDDM");

            // ANEK1A is excluded for RW25C, the second key.
            var noUseSids = new Dictionary<string, List<string>> { { "RW07C", new List<string>() }, { "RW25C", new List<string> { "ANEK1A" } } };
            Assert.Empty(specifier.AvailableSids(route, "", noUseSids));

            // MIQ1A is excluded for RW26R, the second key.
            specifier.SetStarCollection(repository.GetSTARListForAirport("EDDM").SelectMany(s => s.GetAllSidStarWrappers()).ToList());
            var noUseStars = new Dictionary<string, List<string>> { { "RW08L", new List<string>() }, { "RW26R", new List<string> { "MIQ1A" } } };
            Assert.Empty(specifier.AvailableStars(route, "", noUseStars));
        }

        [Fact]
        public void AlwaysConnectingKeepsTheStarsWhenTheRunwayHasNoApproach()
        {
            NavigationRepository repository = s_Manager.Value.Repository;
            var handler = new NavigationHandler(repository);
            handler.SetStarCollection("EDDF", "EDDM", repository.GetSTARListForAirport("EDDM").SelectMany(s => s.GetAllSidStarWrappers()).ToList());
            // Moq builds a specification whose two flags return true, with every other member left
            // at its default.
            var spec = Mock.Of<IESIDSTARCalculationSpecification>(s => s.UseShortestSIDSTAR && s.ShouldAlwaysConnectApproachesToStars);

            // EDDM has no approach, so MIQ1A is chosen without one.
            Route route = handler.CreateRoute("ANEKI UL975 TABUM", "EDDF", "EDDM", null, new Dictionary<string, List<string>>(), spec);
            // The null-conditional makes a missing STAR an assertion failure rather than a
            // NullReferenceException.
            Assert.Equal("MIQ1A", route.Star?.Identifier);
            Assert.Null(route.Approach);
        }

        [Fact]
        public void ProceduresThatShareAPartEachGetItsPoints()
        {
            var sids = s_Manager.Value.Repository.GetSIDListForAirport("EDDF").ToList();

            Assert.Equal(2, sids.Count);
            // TOBAK2B reaches part 1 through composite row 4, yet each procedure's part 1 still
            // carries the full RW25C, FFM, ANEKI path.
            Assert.All(sids, s => Assert.Equal(new[] { "RW25C", "FFM", "ANEKI" }, s.GetSidStarPartById(1).Path.Points.Select(p => p.Identifier)));
        }

        [Fact]
        public void NextIdsFollowTheHighestStoredOnes()
        {
            var reader = new SqlReader(SqlServer.ConnectionString(s_Nav2.Value));
            // The highest airway id is 7, so the next one is 8.
            Assert.Equal(8, reader.GetNextAirwayId());
            // The highest segment id is 23, so the next one is 24.
            Assert.Equal(24, reader.GetNextAirwaySegmentId());
            // UL975's orders are 1, 2 and 5, so the next order is the highest plus one (6), not
            // the count plus one (4).
            Assert.Equal(6, reader.GetNextAirwaySegmentOrder(new EAirway(7, "UL975", "EUR")));
            // An airway with no segments yet starts at order 1.
            Assert.Equal(1, reader.GetNextAirwaySegmentOrder(new EAirway(99, "UN1", "EUR")));
        }
    }
}
