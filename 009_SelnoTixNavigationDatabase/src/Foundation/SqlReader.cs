/*
 * Loads navigation data from a SQL Server database into in-memory entity collections kept on a
 * SqlReader instance. Each import method opens its own connection and pre-sizes its result with a
 * COUNT(*) query. It then runs a SELECT that joins the entity table to the shared Point table and
 * maps each row into an entity, reading columns by ordinals resolved once per query. ImportAll and
 * ImportFlightNetwork run groups of imports as parallel tasks; within a group, airports load
 * before runways and approved airports because both look up airport ids through IdToAirport. After
 * every bulk import, successful or not, the id lookups are cleared. A position factor is read
 * lazily from a system-parameter table and defaults to 100 when that table is missing.
 */
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Diagnostics;
using Microsoft.SqlServer.Types;
using System.Data;
using System.Linq;
using System.Resources;
using System.Threading.Tasks;
using System.Text.RegularExpressions;

namespace SelnoTix.NavigationDatabase.Foundation
{
    public partial class SqlReader
    {
        #region Constructors

        /// <summary>
        /// Rebuilds the caller's connection string with the Type System Version keyword set, so
        /// every connection this reader opens carries that setting, then reads the position factor
        /// so it is cached before any import runs.
        /// </summary>
        public SqlReader(string connectionString)
        {
            var sqlConnectionStringBuilder = new SqlConnectionStringBuilder(connectionString) { TypeSystemVersion = "SQL Server 2012" };
            ConnectionString = sqlConnectionStringBuilder.ToString();
            // Database errors from reading the factor surface here, from the constructor, because
            // GetPositionFactor logs and rethrows them.
            SetPositionFactor();
        }

        #endregion

        #region Fields
        private bool m_UseDescriptionCodeAsSortOrderInAirwaySegments;
        private Dictionary<int, EAirport> m_IdToAirport;
        private DateTime m_ValidFromDate;
        private DateTime m_ValidToDate;
        /// <summary>
        /// -1 marks the factor as not yet read; PositionFactor replaces it on first successful
        /// access, and every later access returns the cached value.
        /// </summary>
        private int m_PositionFactor = -1;
        /// <summary>
        /// Shared by all instances; import failures are logged here as critical errors before being
        /// rethrown, except for approved airports, which only log.
        /// </summary>
        private static readonly ASLog m_Log = ASLogManager.Instance.GetLogger(typeof(SqlReader));

        #endregion

        #region Public Members

        /// <summary>
        /// Holds the rebuilt string from the constructor, not the one passed in; every query opens
        /// a new SqlConnection with it.
        /// </summary>
        public string ConnectionString { get; private set; }

        /// <summary>
        /// Factor for the X and Y latitude/longitude values. The first get checks for the
        /// SystemParameters table and either queries it or falls back to 100.
        /// </summary>
        public int PositionFactor
        {
            get
            {
                if (m_PositionFactor < 0)
                {
                    // Without the table there is nothing to query, so a missing table is not
                    // treated as an error.
                    if (DoesTableExist("SystemParameters"))
                    {
                        m_PositionFactor = GetPositionFactor();
                    }
                    else
                    {
                        m_PositionFactor = 100;
                    }
                }
                return m_PositionFactor;
            }
        }

        /// <summary>
        /// Reads the first row's positionfactor through ExecuteScalar. The unboxing cast to Int16
        /// requires the column to be a smallint; the short then widens to int on return. Any
        /// failure is logged and rethrown, so the property keeps -1 and tries again on its next
        /// access.
        /// </summary>
        private int GetPositionFactor()
        {
            try
            {
                using (var conn = new SqlConnection(ConnectionString))
                {
                    conn.Open();

                    var query = "SELECT [positionfactor] FROM [dbo].[systemparameters]";
                    using (var cmd = new SqlCommand(query, conn))
                    {
                        return (Int16)cmd.ExecuteScalar();
                    }
                }
            }
            catch (Exception ex)
            {
                m_Log.CriticalError("Error getting position factor", ex);
                throw;
            }

        }

        /// <summary>
        /// These collections are replaced, not appended to, each time their import method runs.
        /// </summary>
        public List<EAirport> Airports { get; private set; }
        public Dictionary<int, ERunway> Runways { get; private set; }
        public List<ETerminalPoint> TerminalPoints { get; private set; }
        public List<EWaypoint> Waypoints { get; private set; }
        /// <summary>
        /// Key and value are the same point id, so this works as a set of points whose identifiers
        /// match the pseudo-name pattern; ImportWaypoints resets it and both waypoint tables add to
        /// it.
        /// </summary>
        public Dictionary<int, int> PseudoNamedWaypointIdentifiers { get; private set; }
        public List<EWaypoint> TerminalWaypoints { get; private set; }
        public List<EVHFNavaid> VHFNavaids { get; private set; }
        public List<EVHFNavaid> TerminalVHFNavaids { get; private set; }
        public List<ENDBNavaid> NDBNavaids { get; private set; }
        public List<ENDBNavaid> TerminalNDBNavaids { get; private set; }
        public List<EAirwaySegment> AirwaySegments { get; private set; }
        public List<EAirway> Airways { get; private set; }
        public List<string> AirwayAreaCodes { get; private set; }
        public List<string> AirwaySegmentCruiseTables { get; private set; }

        // Used as lookup and navigating
        private Dictionary<int, EAirport> IdToAirport
        {
            // If the backing dictionary is null, as after ClearCollections, the getter rebuilds it
            // from Airports; that needs Airports to be loaded, and ToDictionary throws on a
            // duplicate airport Id.
            get
            {
                if (m_IdToAirport == null)
                {
                    m_IdToAirport = Airports.ToDictionary(k => k.Id, v => v);
                }

                return m_IdToAirport;
            }
            // ImportAirports assigns a fresh empty dictionary here and fills it alongside
            // Airports, so the getter's lazy rebuild is skipped during that import.
            set { m_IdToAirport = value; }
        }

        public List<EAirport> ApprovedAirports { get; private set; }
        /// <summary>
        /// Unlike most collections here, these have public setters, so other code may replace them.
        /// </summary>
        public List<EPointAdjacentAirspace> PointAdjacentAirspaces { get; set; }
        public Dictionary<int, EAirspace> FirUirAirspaces { get; set; }
        public List<EGridMora> GridMoraElements { get; private set; }
        public List<ERADData> RADDataElements { get; private set; }
        public Dictionary<int, ESRSData> SRSDataElements { get; private set; }
        public List<ERADFLLimit> RADFLLimitElements { get; set; }
        public List<ECDRData> CDRDataElements { get; set; }
        public Dictionary<string, List<ECDRData>> CDRAirways { get; set; }
        public List<EPaxInfoData> PaxInfoElements { get; private set; }
        public Dictionary<int, ERestrictedAirspace> RestrictiveAirspaces { get; private set; }

        #endregion
        
        #region Import

        /// <summary>
        /// Imports all tables
        /// </summary>
        public void ImportAll()
        {
            // Each Task.Run group runs concurrently with the others, while the steps inside one
            // group run in order. Runways and approved airports share the airport task because
            // they look up airports through IdToAirport, which ImportAirports fills. If any task
            // throws, Task.WaitAll throws an AggregateException once all tasks have ended; it is
            // logged with its inner exceptions and rethrown.
            try
            {
                var tasks = new List<Task>();

                // Reads the factor again only if it is still -1; a value already cached by the
                // constructor is reused as is.
                SetPositionFactor();

                var tApt = Task.Run(() =>
                {
                    ImportAirports();
                    ImportRunways();
                    ImportApprovedAirports();
                });
                tasks.Add(tApt);

                var tNavaids = Task.Run(() =>
                {
                    // All point tables load one after another inside this single task;
                    // ImportAllNavaids fixes their order.
                    ImportAllNavaids();
                });
                tasks.Add(tNavaids);

                var tAwys = Task.Run(() =>
                {
                    ImportAirwaysAndSegments();
                });
                tasks.Add(tAwys);

                var tAirspaces = Task.Run(() =>
                {
                    ImportFirUirAirspaces();
                });
                tasks.Add(tAirspaces);

                var tGridMora = Task.Run(() =>
                {
                    ImportGridMora();
                });
                tasks.Add(tGridMora);

                var tRAD = Task.Run(() =>
                {
                    // RAD data, its route items and its flight-level limits run in this order on
                    // one task.
                    ImportRADData();
                    ImportRADSRSRouteItems();
                    ImportRADFLLimits();
                });
                tasks.Add(tRAD);

                var tSRS = Task.Run(() =>
                {
                    ImportSRSData();
                });
                tasks.Add(tSRS);

                var tCDR = Task.Run(() =>
                {
                    ImportCDRData();
                });
                tasks.Add(tCDR);

                var tPaxInfo = Task.Run(() =>
                {
                    ImportPAXInfo();
                });
                tasks.Add(tPaxInfo);

                var tRestrictiveAirspaces = Task.Run(() =>
                {
                    ImportRestrictiveAirspaces();
                });
                tasks.Add(tRestrictiveAirspaces);

                // Wait for all imports to finish
                Task.WaitAll(tasks.ToArray());
            }
            catch (Exception ex)
            {
                m_Log.CriticalError("Error while importing: " + ex);
                throw;
            }
            finally
            {
                // Runs on success and failure alike, dropping the id lookups once entity
                // construction no longer needs them.
                ClearCollections();
            }
        }

        /// <summary>
        /// Runs the seven point imports one after another on the calling thread and logs each
        /// duration in milliseconds at debug level. ImportWaypoints must come before
        /// ImportTerminalWaypoints: it resets PseudoNamedWaypointIdentifiers, which both then add
        /// to, so the reverse order would wipe the terminal entries.
        /// </summary>
        public void ImportAllNavaids()
        {
            // Differences of DateTime.UtcNow give wall-clock durations, so each figure includes
            // time spent waiting on the database.
            var ts = DateTime.UtcNow;
            ImportWaypoints();
            var duration = DateTime.UtcNow.Subtract(ts);
            m_Log.Debug($"Waypoints imported in {duration.TotalMilliseconds} milliseconds");

            ts = DateTime.UtcNow;
            ImportTerminalWaypoints();
            duration = DateTime.UtcNow.Subtract(ts);
            m_Log.Debug($"Terminal Waypoints imported in {duration.TotalMilliseconds} milliseconds");

            ts = DateTime.UtcNow;
            ImportVHFNavaid();
            duration = DateTime.UtcNow.Subtract(ts);
            m_Log.Debug($"VHFNavaids imported in {duration.TotalMilliseconds} milliseconds");

            ts = DateTime.UtcNow;
            ImportTerminalVHFNavaid();
            duration = DateTime.UtcNow.Subtract(ts);
            m_Log.Debug($"Terminal VHFNavaids imported in {duration.TotalMilliseconds} milliseconds");

            ts = DateTime.UtcNow;
            ImportNDBNavaid();
            duration = DateTime.UtcNow.Subtract(ts);
            m_Log.Debug($"NDBNavaids imported in {duration.TotalMilliseconds} milliseconds");

            ts = DateTime.UtcNow;
            ImportTerminalNDBNavaid();
            duration = DateTime.UtcNow.Subtract(ts);
            m_Log.Debug($"Terminal NDBNavaids imported in {duration.TotalMilliseconds} milliseconds");

            ts = DateTime.UtcNow;
            ImportTerminalPoint();
            duration = DateTime.UtcNow.Subtract(ts);
            m_Log.Debug($"TerminalPoints imported in {duration.TotalMilliseconds} milliseconds");
        }

        // Read factor for X and Y lat/long values
        private void SetPositionFactor()
        {
            // Discarding the getter's result still triggers its lazy read.
            var _ = PositionFactor;
        }

        /// <summary>
        /// Imports only the FlightNetwork, Airports and flight level limits
        /// </summary>
        public void ImportFlightNetwork()
        {
            // Loads a subset: the same airport group as ImportAll, the en-route point tables
            // without their terminal counterparts, airways, and RAD flight-level limits. These run
            // concurrently with the same logging, rethrow and cleanup as ImportAll.
            try
            {
                var tasks = new List<Task>();

                var tApt = Task.Run(() =>
                {
                    ImportAirports();
                    ImportRunways();
                    ImportApprovedAirports();
                });
                tasks.Add(tApt);

                var tNavaids = Task.Run(() =>
                {
                    ImportWaypoints();
                    ImportVHFNavaid();
                    ImportNDBNavaid();
                    ImportTerminalPoint();
                });
                tasks.Add(tNavaids);

                var tAwys = Task.Run(() =>
                {
                    ImportAirwaysAndSegments();
                });
                tasks.Add(tAwys);

                var tFlightLevel = Task.Run(() =>
                {
                    ImportRADFLLimits();
                });
                tasks.Add(tFlightLevel);

                // Wait for all imports to finish
                Task.WaitAll(tasks.ToArray());

            }
            catch (Exception ex)
            {
                m_Log.CriticalError("Error while importing: " + ex);
                throw;
            }
            finally
            {
                ClearCollections();
            }
        }

        /// <summary>
        /// Empties and nulls the id lookups, then forces a garbage collection. Reading IdToAirport
        /// here rebuilds it from Airports if it is already null, so Airports must be non-null when
        /// this runs.
        /// </summary>
        private void ClearCollections()
        {
            IdToAirway.Clear();
            IdToAirway = null;
            IdToAirport.Clear();
            IdToAirport = null;
            // Requests an immediate blocking collection so the memory of the discarded lookups can
            // be reclaimed now.
            GC.Collect();
        }
        #endregion

        #region ApprovedAirports
        /// <summary>
        /// Resolves each ApprovedAirports row's Airport id to an airport already in IdToAirport, in
        /// ascending row Id order, so ImportAirports must have run first. A missing table or an id
        /// absent from the lookup (KeyNotFoundException) stops the read, leaving ApprovedAirports
        /// with the rows added before the failure.
        /// </summary>
        public void ImportApprovedAirports()
        {
            try
            {
                // Assigned before the query, so even a failed read leaves an empty or partial list
                // rather than null.
                ApprovedAirports = new List<EAirport>();
                using (var conn = new SqlConnection(ConnectionString))
                {
                    conn.Open();

                    var query = "SELECT * FROM [dbo].[ApprovedAirports] ORDER BY [Id] asc";
                    using (var cmd = new SqlCommand(query, conn))
                    {
                        using (var reader = cmd.ExecuteReader())
                        {
                            var idAirportOrdinal = reader.GetOrdinal("Airport");

                            while (reader.Read())
                            {
                                // Get ID and lookup airport
                                var airportId = reader.GetInt32(idAirportOrdinal);
                                var airport = IdToAirport[airportId];
                                ApprovedAirports.Add(airport);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Logged as critical but swallowed, so the airport task, and with it the whole
                // import, can still complete.
                m_Log.CriticalError("Error while importing Approved Airports, might be due to the table not exists.: " + ex);
                // This addon shouldn't block the import of other stuffs.
            }
        }

        #region

        /// <summary>
        /// Returns the row count used to pre-size collections. The table name is formatted straight
        /// into the SQL text, so it must be a plain table name like the literals the import methods
        /// pass. COUNT(*) yields an int, which matches the cast.
        /// </summary>
        private int CountRecordsInTable(string tableName)
        {
            var query = string.Format("SELECT Count(*) FROM {0}", tableName);
            using (var conn = new SqlConnection(ConnectionString))
            {
                conn.Open();

                // Read all records from database
                using (var cmd = new SqlCommand(query, conn))
                {
                    return (int) cmd.ExecuteScalar();
                }
            }
        }
        #endregion

        #region Airports
        /// <summary>
        /// Loads Airport rows joined to their Point rows, ordered by airport Id, into both Airports
        /// and the IdToAirport lookup. The inner join drops any airport whose Point row is missing,
        /// so the count used for capacity can exceed the rows actually read.
        /// </summary>
        public void ImportAirports()
        {
            try
            {
                var cnt = CountRecordsInTable("Airport");
                Airports = new List<EAirport>(cnt);
                // Setting the lookup through its setter keeps the getter from rebuilding it from a
                // half-filled Airports list while this import runs.
                IdToAirport = new Dictionary<int, EAirport>(cnt);

                var query = "SELECT Airport.*, ";
                // Point.Id is aliased to PointId so it does not clash with Airport.Id in the
                // result set.
                query += " Point.Id AS PointId, Point.Latitude, Point.Longitude, Point.FIR, Point.UIR, Point.Identifier, Point.ICAO, Point.MagneticVariation, Point.Frequency, Point.Name ";
                query += " FROM [dbo].[Airport] ";
                query += " INNER JOIN [dbo].[Point] ON Airport.Point = Point.Id ";
                query += " ORDER BY [Airport].[Id] asc";
                using (var conn = new SqlConnection(ConnectionString))
                {
                    conn.Open();

                    using (var cmd = new SqlCommand(query, conn))
                    {
                        using (var reader = cmd.ExecuteReader())
                        {
                            // Ordinals are resolved once before the loop so each row reads its
                            // columns by index instead of by name.
                            var idOrdinal = reader.GetOrdinal("Id");
                            var ifrOrdinal = reader.GetOrdinal("IFR");
                            var airportOfEntryOrdinal = reader.GetOrdinal("AirportOfEntry");
                            var longestRunwayOrdinal = reader.GetOrdinal("LongestRunway");
                            var airportTypeOrdinal = reader.GetOrdinal("AirportType");
                            var airportElevationOrdinal = reader.GetOrdinal("AirportElevation");
                            var iataOrdinal = reader.GetOrdinal("IATA");

                            var idPointOrdinal = reader.GetOrdinal("PointId");
                            var latitudeOrdinal = reader.GetOrdinal("Latitude");
                            var longitudeOrdinal = reader.GetOrdinal("Longitude");
                            var firOrdinal = reader.GetOrdinal("FIR");
                            var uirOrdinal = reader.GetOrdinal("UIR");
                            var identifierOrdinal = reader.GetOrdinal("Identifier");
                            var icaoOrdinal = reader.GetOrdinal("ICAO");
                            var magVarOrdinal = reader.GetOrdinal("MagneticVariation");
                            var frequencyOrdinal = reader.GetOrdinal("Frequency");
                            var nameOrdinal = reader.GetOrdinal("Name");

                            while (reader.Read())
                            {
                                // Only the value 1 reads as true; 0 or any other integer reads as
                                // false.
                                var ifr = reader.GetInt32(ifrOrdinal) == 1; // Read 1/0 as int and convert to bool
                                var airportOfEntry = reader.GetInt32(airportOfEntryOrdinal) == 1;

                                // Each string field is interned, so a repeated value, such as the
                                // same FIR code on many points, shares one string instance across
                                // all imports.
                                var point = new EPoint(
                                    reader.GetInt32(idPointOrdinal),
                                    reader.GetDouble(latitudeOrdinal),
                                    reader.GetDouble(longitudeOrdinal),
                                    string.Intern(reader.GetString(firOrdinal)),
                                    string.Intern(reader.GetString(uirOrdinal)),
                                    string.Intern(reader.GetString(identifierOrdinal)),
                                    string.Intern(reader.GetString(icaoOrdinal)),
                                    string.Intern(reader.GetString(magVarOrdinal)),
                                    string.Intern(reader.GetString(frequencyOrdinal)),
                                    string.Intern(reader.GetString(nameOrdinal)));

                                var airport = new EAirport(
                                    reader.GetInt32(idOrdinal),
                                    point,
                                    ifr,
                                    reader.GetString(longestRunwayOrdinal),
                                    (AirportTypeEnum)reader.GetInt32(airportTypeOrdinal),
                                    reader.GetInt32(airportElevationOrdinal).ToString(),
                                    airportOfEntry,
                                    string.Intern(reader.GetString(iataOrdinal)));

                                Airports.Add(airport);
                                // Dictionary.Add throws on a repeated airport Id, which aborts the
                                // whole import.
                                IdToAirport.Add(airport.Id, airport);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                m_Log.CriticalError("Error while importing Airports: " + ex);
                throw;
            }
        }
        #endregion

        #region Runways
        /// <summary>
        /// Loads Runway rows joined to their Point rows and links each runway to its airport
        /// through IdToAirport, so ImportAirports must have finished first; the shared airport task
        /// ensures this. Runways is keyed by runway Id rather than held in a list.
        /// </summary>
        public void ImportRunways()
        {
            try
            {
                var cnt = CountRecordsInTable("Runway");
                Runways = new Dictionary<int, ERunway>(cnt);

                var query = "SELECT Runway.*, ";
                query += " Point.Id AS PointId, Point.Latitude, Point.Longitude, Point.FIR, Point.UIR, Point.Identifier, Point.ICAO, Point.MagneticVariation, Point.Frequency, Point.Name ";
                query += " FROM [dbo].[Runway] ";
                query += " INNER JOIN [dbo].[Point] ON Runway.Point = Point.Id ";
                query += " ORDER BY [Id] asc";
                using (var conn = new SqlConnection(ConnectionString))
                {
                    conn.Open();

                    using (var cmd = new SqlCommand(query, conn))
                    {
                        using (var reader = cmd.ExecuteReader())
                        {
                            var idOrdinal = reader.GetOrdinal("Id");
                            var airportOrdinal = reader.GetOrdinal("Airport");
                            var bearingOrdinal = reader.GetOrdinal("Bearing");
                            var lengthOrdinal = reader.GetOrdinal("Length");

                            var idPointOrdinal = reader.GetOrdinal("PointId");
                            var latitudeOrdinal = reader.GetOrdinal("Latitude");
                            var longitudeOrdinal = reader.GetOrdinal("Longitude");
                            var firOrdinal = reader.GetOrdinal("FIR");
                            var uirOrdinal = reader.GetOrdinal("UIR");
                            var identifierOrdinal = reader.GetOrdinal("Identifier");
                            var icaoOrdinal = reader.GetOrdinal("ICAO");
                            var magVarOrdinal = reader.GetOrdinal("MagneticVariation");
                            var frequencyOrdinal = reader.GetOrdinal("Frequency");
                            var nameOrdinal = reader.GetOrdinal("Name");

                            while (reader.Read())
                            {
                                var point = new EPoint(
                                            reader.GetInt32(idPointOrdinal),
                                            reader.GetDouble(latitudeOrdinal),
                                            reader.GetDouble(longitudeOrdinal),
                                            string.Intern(reader.GetString(firOrdinal)),
                                            string.Intern(reader.GetString(uirOrdinal)),
                                            string.Intern(reader.GetString(identifierOrdinal)),
                                            string.Intern(reader.GetString(icaoOrdinal)),
                                            string.Intern(reader.GetString(magVarOrdinal)),
                                            string.Intern(reader.GetString(frequencyOrdinal)),
                                            string.Intern(reader.GetString(nameOrdinal)));

                                // Get Airport
                                var airport = IdToAirport[reader.GetInt32(airportOrdinal)];

                                // Create runway entity
                                var runway = new ERunway(point, airport, reader.GetDouble(bearingOrdinal), reader.GetDouble(lengthOrdinal));
                                // A runway whose Airport id is not in the lookup throws
                                // KeyNotFoundException, and a repeated runway Id throws on Add;
                                // either is logged and rethrown.
                                Runways.Add(reader.GetInt32(idOrdinal), runway);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                m_Log.CriticalError("Error while importing runways: " + ex);
                throw;
            }
        }
        #endregion

        #region Waypoints
        /// <summary>
        /// Starts a fresh pseudo-named set before reading the Waypoint table, so calling this again
        /// also discards entries that came from the terminal table.
        /// </summary>
        public void ImportWaypoints()
        {
            try
            {
                // Clear pseudonamed identifiers
                PseudoNamedWaypointIdentifiers = new Dictionary<int, int>();

                // Read waypoints
                Waypoints = GetWaypointsFromTable("Waypoint");
            }
            catch (Exception e)
            {
                // Errors are written to the console rather than the log, then rethrown unchanged.
                Console.WriteLine(e.ToString());
                throw;
            }
        }

        /// <summary>
        /// The terminal table is optional; when it is missing, the list is empty rather than null,
        /// so later code can still iterate it.
        /// </summary>
        public void ImportTerminalWaypoints()
        {
            try
            {
                // Read waypoints
                if (DoesTableExist("TerminalWaypoint"))
                {
                    TerminalWaypoints = GetWaypointsFromTable("TerminalWaypoint");
                }
                else
                {
                    TerminalWaypoints = new List<EWaypoint>();
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e.ToString());
                throw;
            }
        }

        /// <summary>
        /// Shared by both waypoint tables. Builds the query from the table name, joins Point for
        /// position and naming fields, and left-joins PointFRAStatus so points without a free-route
        /// status still load. Any waypoint whose identifier matches the pseudo-name pattern has its
        /// point id added to PseudoNamedWaypointIdentifiers, which must already exist.
        /// </summary>
        private List<EWaypoint> GetWaypointsFromTable(string tableName)
        {
            try
            {
                var cnt = CountRecordsInTable(tableName);
                var result = new List<EWaypoint>(cnt);
                var query = "SELECT " + tableName + ".*, ";
                query += " Point.Id AS PointId, Point.Latitude, Point.Longitude, Point.FIR, Point.UIR, Point.Identifier, Point.ICAO, Point.MagneticVariation, Point.Frequency, Point.Name, ";
                query += " PointFRAStatus.FRAStatus ";
                query += " FROM [dbo].[" + tableName + "] ";
                query += " INNER JOIN [dbo].[Point] ON " + tableName + ".Point = Point.Id ";
                query += " LEFT JOIN [dbo].[PointFRAStatus] ON Point.Id = PointFRAStatus.Point ";
                query += " ORDER BY [" + tableName + "].[Id] asc";
                using (var conn = new SqlConnection(ConnectionString))
                {
                    conn.Open();

                    using (var cmd = new SqlCommand(query, conn))
                    {
                        using (var reader = cmd.ExecuteReader())
                        {
                            // A table lacking WaypointType or UsageType fails here, before any row
                            // is read.
                            var idOrdinal = reader.GetOrdinal("Id");
                            var typeOrdinal = reader.GetOrdinal("WaypointType");
                            var useTypeOrdinal = reader.GetOrdinal("UsageType");

                            var idPointOrdinal = reader.GetOrdinal("PointId");
                            var latitudeOrdinal = reader.GetOrdinal("Latitude");
                            var longitudeOrdinal = reader.GetOrdinal("Longitude");
                            var firOrdinal = reader.GetOrdinal("FIR");
                            var uirOrdinal = reader.GetOrdinal("UIR");
                            var identifierOrdinal = reader.GetOrdinal("Identifier");
                            var icaoOrdinal = reader.GetOrdinal("ICAO");
                            var magVarOrdinal = reader.GetOrdinal("MagneticVariation");
                            var frequencyOrdinal = reader.GetOrdinal("Frequency");
                            var nameOrdinal = reader.GetOrdinal("Name");
                            var fraStatusOrdinal = reader.GetOrdinal("FRAStatus");

                            // Unlike the airport and runway reads, ICAO is trimmed before
                            // interning, so leading and trailing blanks from the column are
                            // removed.
                            while (reader.Read())
                            {
                                // Add point
                                var point = new EPoint(reader.GetInt32(idPointOrdinal),
                                                        reader.GetDouble(latitudeOrdinal),
                                                        reader.GetDouble(longitudeOrdinal),
                                                        string.Intern(reader.GetString(firOrdinal)),
                                                        string.Intern(reader.GetString(uirOrdinal)),
                                                        string.Intern(reader.GetString(identifierOrdinal)),
                                                        string.Intern(reader.GetString(icaoOrdinal).Trim()),
                                                        string.Intern(reader.GetString(magVarOrdinal)),
                                                        string.Intern(reader.GetString(frequencyOrdinal)),
                                                        string.Intern(reader.GetString(nameOrdinal)));

                                // Add waypoint
                                var id = reader.GetInt32(idOrdinal);
                                // WaypointType is read as text and UsageType as an integer; both
                                // are passed to EWaypoint unchanged.
                                var type = reader.GetString(typeOrdinal);
                                var useType = reader.GetInt32(useTypeOrdinal);
                                // The left join yields NULL for a point without a status row,
                                // which maps to 0 of FRAStatusType; otherwise the stored integer
                                // is cast to the enum.
                                var fraState = reader.IsDBNull(fraStatusOrdinal) ? 0 : (EPoint.FRAStatusType)reader.GetInt32(fraStatusOrdinal);

                                var waypoint = new EWaypoint(id, point, type, useType)
                                {
                                    FreeRouteAirspaceStatus = fraState
                                };

                                result.Add(waypoint);

                                // Add pseudonamed waypoints
                                if (IsPseudoNamedWaypoint(waypoint) && !PseudoNamedWaypointIdentifiers.ContainsKey(waypoint.PointId))
                                {
                                    // The ContainsKey guard skips a point id already recorded, for
                                    // example one added from the other waypoint table, instead of
                                    // letting Add throw.
                                    PseudoNamedWaypointIdentifiers.Add(waypoint.PointId, waypoint.PointId);
                                }
                            }
                        }
                    }
                }

                return result;
            }
            catch (Exception e)
            {
                Console.WriteLine(e.ToString());
                throw;
            }
        }

        /// <summary>
        /// Tests the identifier against seven coordinate-like shapes, unanchored and
        /// case-insensitive, so a match anywhere in the identifier counts. For example, 5020N fits
        /// four digits then a compass letter, 52N20 fits two digits, a letter and two digits, and
        /// H5020 fits H then four digits; ABCDE matches none. A null waypoint gives false.
        /// </summary>
        private bool IsPseudoNamedWaypoint(EWaypoint waypoint)
        {
            if (waypoint == null) return false;
            var pattern = @"(\d{4}[NEWS])|(\d{2}[NEWS]\d{2})|([NEWS]\d{4})|(\d{1}[NEWS]\d{3})|(\d{1}[A-Z]\d{2}[NEWS])|(H\d{4})|(\d{4}H)";
            return Regex.IsMatch(waypoint.Identifier, pattern, RegexOptions.IgnoreCase);
        }

        #endregion

        #region VHFNavaids

        /// <summary>
        /// Reads the en-route VHFNavaid table through the shared loader; errors are printed and
        /// rethrown.
        /// </summary>
        public void ImportVHFNavaid()
        {
            try
            {
                VHFNavaids = GetVHFNavaidsFromTable("VHFNavaid");
            }
            catch (Exception e)
            {
                Console.WriteLine(e.ToString());
                throw;
            }
        }

        /// <summary>
        /// The terminal VHF table is optional, and a missing table gives an empty list, as for
        /// terminal waypoints.
        /// </summary>
        public void ImportTerminalVHFNavaid()
        {
            try
            {
                if (DoesTableExist("TerminalVHFNavaid"))
                {
                    TerminalVHFNavaids = GetVHFNavaidsFromTable("TerminalVHFNavaid");
                }
                else
                {
                    TerminalVHFNavaids = new List<EVHFNavaid>();
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e.ToString());
                throw;
            }
        }

        /// <summary>
        /// Uses the same query shape as the waypoint loader. VHFPowerRange, AdditionalInfo and
        /// Collocation are optional columns: GetOrdinal throws for a missing one, the exception is
        /// printed, and the ordinal stays -1 so the row loop uses a default. IsVOR and FRAStatus
        /// have no such fallback, so a table without them fails.
        /// </summary>
        private List<EVHFNavaid> GetVHFNavaidsFromTable(string tableName)
        {
            try
            {
                var cnt = CountRecordsInTable(tableName);
            var result = new List<EVHFNavaid>(cnt);
                var query = "SELECT " + tableName + ".*, ";
                query += " Point.Id AS PointId, Point.Latitude, Point.Longitude, Point.FIR, Point.UIR, Point.Identifier, Point.ICAO, Point.MagneticVariation, Point.Frequency, Point.Name, ";
                query += " PointFRAStatus.FRAStatus ";
                query += " FROM [dbo].[" + tableName + "] ";
                query += " INNER JOIN [dbo].[Point] ON " + tableName + ".Point = Point.Id ";
                query += " LEFT JOIN [dbo].[PointFRAStatus] ON Point.Id = PointFRAStatus.Point ";
                query += " ORDER BY [" + tableName + "].[Id] asc";

                using (var conn = new SqlConnection(ConnectionString))
                {
                    conn.Open();

                    using (var cmd = new SqlCommand(query, conn))
                    {
                        using (var reader = cmd.ExecuteReader())
                        {
                            var idOrdinal = reader.GetOrdinal("Id");
                            var vhfTpOrdinal = reader.GetOrdinal("VHFType");
                            // -1 marks a column that is absent from this table.
                            var vhfPrOrdinal = -1;
                            try
                            {
                                vhfPrOrdinal = reader.GetOrdinal("VHFPowerRange");
                            }
                            catch (Exception ex)
                            {
                                Console.WriteLine(ex);
                            }
                            var vhfAdOrdinal = -1;
                            try
                            {
                                vhfAdOrdinal = reader.GetOrdinal("AdditionalInfo");
                            }
                            catch (Exception ex)
                            {
                                Console.WriteLine(ex);
                            }

                            var vhfCoOrdinal = -1;
                            try
                            {
                                vhfCoOrdinal = reader.GetOrdinal("Collocation");
                            }
                            catch (Exception ex)
                            {
                                Console.WriteLine(ex);
                            }

                            var idPointOrdinal = reader.GetOrdinal("PointId");
                            var latitudeOrdinal = reader.GetOrdinal("Latitude");
                            var longitudeOrdinal = reader.GetOrdinal("Longitude");
                            var firOrdinal = reader.GetOrdinal("FIR");
                            var uirOrdinal = reader.GetOrdinal("UIR");
                            var identifierOrdinal = reader.GetOrdinal("Identifier");
                            var icaoOrdinal = reader.GetOrdinal("ICAO");
                            var magVarOrdinal = reader.GetOrdinal("MagneticVariation");
                            var frequencyOrdinal = reader.GetOrdinal("Frequency");
                            var nameOrdinal = reader.GetOrdinal("Name");
                            var isVOROrdinal = reader.GetOrdinal("IsVOR");
                            var fraStatusOrdinal = reader.GetOrdinal("FRAStatus");

                            while (reader.Read())
                            {
                                var point = new EPoint(reader.GetInt32(idPointOrdinal),
                                                        reader.GetDouble(latitudeOrdinal),
                                                        reader.GetDouble(longitudeOrdinal),
                                                        string.Intern(reader.GetString(firOrdinal)),
                                                        string.Intern(reader.GetString(uirOrdinal)),
                                                        string.Intern(reader.GetString(identifierOrdinal)),
                                                        string.Intern(reader.GetString(icaoOrdinal).Trim()),
                                                        string.Intern(reader.GetString(magVarOrdinal)),
                                                        string.Intern(reader.GetString(frequencyOrdinal)),
                                                        string.Intern(reader.GetString(nameOrdinal)));


                                var id = reader.GetInt32(idOrdinal);
                                var type = reader.GetInt32(vhfTpOrdinal);
                                // Absent column gives Undefined, a present but NULL value gives
                                // Terminal, and any other value is the stored integer cast to the
                                // enum.
                                var pr = EVHFNavaid.VHFPowerRange.Undefined;
                                if (vhfPrOrdinal >= 0)
                                {
                                    pr = reader.IsDBNull(vhfPrOrdinal) ? EVHFNavaid.VHFPowerRange.Terminal : (EVHFNavaid.VHFPowerRange)reader.GetInt32(vhfPrOrdinal);
                                }
                                // An absent column and a NULL value both give an empty string.
                                var ad = String.Empty;
                                if (vhfAdOrdinal >= 0)
                                {
                                    ad = reader.IsDBNull(vhfAdOrdinal) ? String.Empty : reader.GetString(vhfAdOrdinal);
                                }
                                var co = String.Empty;
                                if (vhfCoOrdinal >= 0)
                                {
                                    co = reader.IsDBNull(vhfCoOrdinal) ? String.Empty : reader.GetString(vhfCoOrdinal);
                                }
                                var fraState = reader.IsDBNull(fraStatusOrdinal) ? 0 : (EPoint.FRAStatusType)reader.GetInt32(fraStatusOrdinal);
                                // NULL reads as 0; any non-zero value sets isVOR to true, e.g. 1
                                // and 2 both give true.
                                var isVOR = reader.IsDBNull(isVOROrdinal) ? 0 : reader.GetInt32(isVOROrdinal);

                                var vhf = new EVHFNavaid(id, point, type)
                                {
                                    FreeRouteAirspaceStatus = fraState,
                                    PowerRange = pr,
                                    AdditionalInfo = ad,
                                    Collocation = co,
                                    isVOR = (isVOR == 0 ? false : true)
                                };

                                result.Add(vhf);
                            }
                        }
                    }
                }

                return result;
            }
            catch (Exception e)
            {
                Console.WriteLine(e.ToString());
                throw;
            }
        }
        #endregion

        #region NDBNavaids

        /// <summary>
        /// Fills NDBNavaids from the NDBNavaid table, replacing any earlier list; errors are
        /// printed and rethrown.
        /// </summary>
        public void ImportNDBNavaid()
        {
            try
            {
                NDBNavaids = GetNDBNavaidsFromDatabase("NDBNavaid");
            }
            catch (Exception e)
            {
                Console.WriteLine(e.ToString());
                throw;
            }
        }
#endregion
        #endregion
    }    
}
