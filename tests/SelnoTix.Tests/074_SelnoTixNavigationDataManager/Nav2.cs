/*
 * Builds one NAV2 database the first time ConnectionString is read, and Install wires it into a
 * fresh Installation as data set 2 together with the account's user airport and waypoint files.
 * Create runs the schema script and then inserts rows in dependency order. Points come first, then
 * the airports, runways, waypoints and navaids that refer to them by Point id, then airway
 * segments, CDR and SRS, then SID/STAR tables, and finally the FIR shapes. All callers share this
 * one database, so anything one test writes to it is seen by the others.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using Microsoft.SqlServer.Types;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.SqlServerStandIn;

namespace SelnoTix.Tests.NavigationDataManager
{
    /// <summary>
    /// One NAV2 data set on the SQL Server stand-in, shared by the route-layer tests (074, 129, 135, 131, 136, 008):
    /// Frankfurt and Munich (and Heathrow, JFK, Los Angeles and Copenhagen), waypoints ANEKI and TABUM, VORs FFM and MIQ, NDB FR, airway UL975 FFM-ANEKI-TABUM-MIQ
    /// with a CDR entry on ANEKI-TABUM, a company-free SRS route EDDF-EDDM, SID ANEK1A and STAR MIQ1A.
    /// </summary>
    internal static class Nav2
    {
        /// <summary>
        /// Lazy's default mode runs Create at most once even if several threads ask at the same
        /// time. If Create throws, the exception is cached and rethrown on every later read.
        /// </summary>
        private static readonly Lazy<string> s_ConnectionString = new Lazy<string>(Create);

        public static string ConnectionString => s_ConnectionString.Value;

        /// <summary>A time inside the validity of data set 2 of <see cref="Installation"/>.</summary>
        public static readonly DateTime ValidTime = new DateTime(2024, 3, 1, 12, 0, 0);

        /// <summary>
        /// An installation whose data set 2 (valid 2024-02-22 to 2024-03-20) is this database, with a user of its own
        /// (airport managers and look-up data are kept per account, user and data set for the run) and the account's
        /// user airport and user waypoint files.
        /// </summary>
        public static Installation Install(string userAirports = "", string userWaypoints = "")
        {
            // A GUID-suffixed name such as pilot- followed by 32 hex digits gives every
            // installation its own user, so per-user cached data from earlier installs is not
            // reused.
            var installation = new Installation(ConnectionString, "pilot-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(installation.AccountPath, "ASNotepad"));
            // Header line plus the given rows, separated by semicolons. The empty default leaves a
            // file with no user airports.
            File.WriteAllText(Path.Combine(installation.AccountPath, "ASNotepad", "userapt.csv"), "ID;Name;Lat;Lon;Var;Elev;RwyL;Iata;Remarks;Fir\r\n" + userAirports);
            Directory.CreateDirectory(Path.Combine(installation.AccountPath, "CUSTOMNAV"));
            // Same for user waypoints: with no rows given, only the header is written.
            File.WriteAllText(Path.Combine(installation.AccountPath, "CUSTOMNAV", "usernav.csv"), "Ident;Icao;Freq;Lat;Lon;Var;Type;Name;X;Comment\r\n" + userWaypoints);
            return installation;
        }

        /// <summary>
        /// Returns a connection string, not the database name that NewDatabase gives.
        /// </summary>
        private static string Create()
        {
            string db = SqlServer.NewDatabase("NAV2", "009_SelnoTixNavigationDatabase/database/NAV2.sql");
            // Parameters are passed as alternating name and value arguments, as in the calls
            // below.
            void Sql(string sql, params object[] p) => SqlServer.Execute(db, sql, p);
            // Every point gets the same ICAO, UIR, variation and frequency values, and its
            // identifier doubles as its name. Coordinates are decimal degrees, with west as
            // negative (e.g. EGLL at -0.461).
            void Point(int id, string ident, double lat, double lon, string fir) =>
                Sql("INSERT INTO [dbo].[Point] (Id, Latitude, Longitude, FIR, UIR, Identifier, ICAO, MagneticVariation, Frequency, Name) VALUES (@Id, @Lat, @Lon, @FIR, 'EDUU', @Ident, 'ED', '2', '114.2', @Ident)",
                    "@Id", id, "@Lat", lat, "@Lon", lon, "@FIR", fir, "@Ident", ident);

            // Uses the same validity as data set 2 of Installation, which ValidTime lies inside.
            Sql("INSERT INTO SystemParameters (Id, positionfactor, ValidFrom, ValidTo, ProductionToolVersion) VALUES (1, 100, @From, @To, '7.1')",
                "@From", new DateTime(2024, 2, 22), "@To", new DateTime(2024, 3, 20));
            // Point ids 2 and 4 are the runway thresholds of Frankfurt (1) and Munich (3).
            Point(1, "EDDF", 50.033, 8.570, "EDGG"); Point(2, "RW25C", 50.040, 8.587, "EDGG");
            Point(3, "EDDM", 48.354, 11.786, "EDMM"); Point(4, "RW26R", 48.363, 11.818, "EDMM");
            Point(10, "ANEKI", 49.900, 8.900, "EDGG"); Point(11, "TABUM", 49.500, 10.200, "EDMM");
            Point(12, "FFM", 50.054, 8.637, "EDGG"); Point(13, "MIQ", 48.570, 11.600, "EDMM"); Point(14, "FR", 50.100, 8.500, "EDGG");
            Point(5, "EGLL", 51.477, -0.461, "EGTT"); Point(6, "KJFK", 40.640, -73.779, "KZNY"); Point(7, "KLAX", 33.943, -118.408, "KZLA"); Point(8, "EKCH", 55.618, 12.656, "EKDK");
            // Airport ids differ from point ids and later tables use airport ids. For example,
            // Munich is airport 2 on point 3.
            Sql("INSERT INTO Airport (Id, Point, IFR, AirportOfEntry, LongestRunway, AirportType, AirportElevation, IATA) VALUES (1, 1, 1, 1, '130', 0, 364, 'FRA'), (2, 3, 1, 0, '131', 0, 1487, 'MUC'), " +
                "(3, 5, 1, 1, '128', 0, 83, 'LHR'), (4, 6, 1, 1, '145', 0, 13, 'JFK'), (5, 7, 1, 1, '125', 0, 125, 'LAX'), (6, 8, 1, 1, '118', 0, 17, 'CPH')");
            // Runway 1 is Frankfurt's RW25C (point 2), and runway 2 is Munich's RW26R (point 4).
            Sql("INSERT INTO Runway (Id, Airport, Point, Bearing, Length) VALUES (1, 1, 2, 249.5, 13123), (2, 2, 4, 263.0, 13123)");
            Sql("INSERT INTO Waypoint (Id, Point, WaypointType, UsageType) VALUES (1, 10, 'W', 2), (2, 11, 'W', 2)");
            // The VHF type is stored as the enum's integer value.
            Sql("INSERT INTO VHFNavaid (Id, Point, VHFType, IsVOR) VALUES (1, 12, @Vor, 1), (2, 13, @Vor, 1)", "@Vor", (int)EVHFNavaid.VHFType.VOR);
            Sql("INSERT INTO NDBNavaid (Id, Point, NavAidClass) VALUES (1, 14, 'H')");
            // Airway id 7 is what the segments below refer to.
            Sql("INSERT INTO Airway (Id, Identifier, AreaCode) VALUES (7, 'UL975', 'EUR')");
            // Segments in Order 1 to 3 chain points 12→10→11→13, i.e. FFM→ANEKI→TABUM→MIQ, with
            // each segment's To being the next segment's From.
            Sql("INSERT INTO AirwaySegment (Id, Airway, [From], [To], Direction, Level, MaxFlightLevel, MinFlightLevel, MinFlightLevelReverse, RouteType, CruiseTable, [Order]) VALUES " +
                "(21, 7, 12, 10, 0, 2, 'FL460', 'FL100', 'FL100', 0, 'EE', 1), (22, 7, 10, 11, 0, 2, 'FL460', 'FL100', 'FL100', 0, 'EE', 2), (23, 7, 11, 13, 0, 2, 'FL460', 'FL100', 'FL100', 0, 'EE', 3)");
            // The CDR names its endpoints both by identifier (ANEKI, TABUM) and by point id (10,
            // 11), and it carries the data set's validity.
            Sql("INSERT INTO CDR (Id, Air_Route_Id, From_Point_Id, To_Point_Id, Min, Max, Monday, CDR_Cat, Route, ValidFrom, ValidTo, FromId, ToId) " +
                "VALUES (1, 'UL975', 'ANEKI', 'TABUM', 250, 460, 'C', '1', '', @From, @To, 10, 11)", "@From", new DateTime(2024, 2, 22), "@To", new DateTime(2024, 3, 20));
            // The first and last points are given both as identifiers and as point ids: FFM is 12
            // and MIQ is 13.
            Sql("INSERT INTO SRS (Id, From_pkt, To_pkt, From_FL, To_FL, SRS_route, Type, First_ptid, FirstPoint_Id, Last_ptid, LastPoint_Id, Weekend) " +
                "VALUES (1, 'EDDF', 'EDDM', '100', '460', 'FFM UL975 MIQ', 'APTAPT', 'FFM', 12, 'MIQ', 13, 0)");
            // Items 1 to 4 list points 12, 10, 11, 13, which is the same order as the airway.
            Sql("INSERT INTO SRS_RouteItems (Id, SRSId, Number, PointId) VALUES (1, 1, 1, 12), (2, 1, 2, 10), (3, 1, 3, 11), (4, 1, 4, 13)");
            // SID/STAR 1 is a departure at airport 1 (Frankfurt), and 2 is an arrival at airport 2
            // (Munich).
            Sql("INSERT INTO SIDSTAR (Id, Airport, Identifier, Arinc424Identifier, Type) VALUES (1, 1, 'ANEK1A', 'ANEK1A', @Sid), (2, 2, 'MIQ1A', 'MIQ1A', @Star)",
                "@Sid", (int)ESIDSTAR.SIDSTARType.SimpleDeparture, "@Star", (int)ESIDSTAR.SIDSTARType.SimpleArrival);
            Sql("INSERT INTO SIDSTARPart (Id, Identifier, Type, TransitionType, ByATC, JetProp) VALUES (1, 'ANEK1A', 0, 5, 0, 0), (2, 'MIQ1A', 1, 4, 0, 0)");
            // Joins each SID/STAR to its single part.
            Sql("INSERT INTO SIDSTARComposite (Id, SIDSTAR, SIDSTARPart) VALUES (1, 1, 1), (2, 2, 2)");
            // The procedure points wrap point ids 2 (RW25C), 12 (FFM), 10 (ANEKI), 11 (TABUM) and
            // 13 (MIQ).
            Sql("INSERT INTO SIDSTARPoint (Id, Point, DescCode) VALUES (1, 2, 'G'), (2, 12, 'V'), (3, 10, 'E'), (4, 11, 'E'), (5, 13, 'V')");
            // Part 1's path runs through procedure points 1, 2, 3: RW25C→FFM→ANEKI. Part 2's path
            // is 4, 5: TABUM→MIQ.
            Sql("INSERT INTO SIDSTARPartPathComposite (Id, SIDSTARPart, SIDSTARPoint, [Order]) VALUES (1, 1, 1, 1), (2, 1, 2, 2), (3, 1, 3, 3), (4, 2, 4, 1), (5, 2, 5, 2)");
            // The departure part serves runway 1 at Frankfurt, and the arrival part serves runway
            // 2 at Munich.
            Sql("INSERT INTO SIDSTARPartRunwayComposite (Id, SIDSTARPart, Runway) VALUES (1, 1, 1), (2, 2, 2)");
            // ANEKI (point 10), where the SID ends, is Frankfurt's departure point.
            Sql("INSERT INTO DepPoints (Id, Airport, Point) VALUES (1, 1, 10)");
            // TABUM (point 11), where the STAR starts, is Munich's arrival point.
            Sql("INSERT INTO ArrPoints (Id, Airport, Point) VALUES (1, 2, 11)");
            // grid MORA (hundreds of feet) of the cells N48-N50 E008-E011, 5000 ft each
            Sql("INSERT INTO GridMora (Id, Coordinate, Height) VALUES (1, 'N48E008', '050050050050'), (2, 'N49E008', '050050050050'), (3, 'N50E008', '050050050050')");
            // FIRs Langen (EDGG, west of 10E) and Munich (EDMM, east of it)
            SqlParameter Shape(string wkt) => new SqlParameter { SqlDbType = SqlDbType.Udt, UdtTypeName = "geography", Value = SqlGeography.Parse(wkt) };
            // Each FIR uses its ICAO code as the airspace address and the same shape in all three
            // geography columns.
            void Fir(int id, string icao, string name, string wkt) =>
                Sql("INSERT INTO Airspace (Id, ICAOCode, Name, FIRUpperLimitFl, UIRLowerLimitFl, UIRUpperLimitFl, AirspaceAddress, AirspaceType, SQLGeography, SmallerSQLGeography, BufferedSQLGeography) " +
                    "VALUES (@Id, @Icao, @Name, 245, 245, 660, @Icao, 0, @Shape, @Shape, @Shape)", "@Id", id, "@Icao", icao, "@Name", name, "@Shape", Shape(wkt));
            // WKT gives longitude before latitude, so EDGG spans 6–10E and 48–52N. Worked case:
            // ANEKI at 8.9E falls in EDGG, while TABUM at 10.2E falls in EDMM, matching the FIR
            // column of their points.
            Fir(1, "EDGG", "LANGEN", "POLYGON((6 48, 10 48, 10 52, 6 52, 6 48))");
            Fir(2, "EDMM", "MUENCHEN", "POLYGON((10 47, 13 47, 13 52, 10 52, 10 47))");
            // The connection string returned here is the value that Lazy caches.
            return SqlServer.ConnectionString(db);
        }
    }
}
