/*
 * Loads navigation data from SQL Server into in-memory collections held by the reader: terminal
 * NDB navaids, terminal points, all points, SIDSTAR parts with their paths and runways, and
 * airways. Each loader builds its SELECT text by concatenation, opens its own connection, looks up
 * column ordinals once, and then reads rows forward with a data reader, interning repeated
 * strings. Optional tables and columns are probed first, and both the query and the row reading
 * change to match what exists. SIDSTAR data is filled in a fixed order: parts first, then paths
 * and runways, which find parts on the ESIDSTAR objects filled by the first step, and finally the
 * removal of parts without points. The database loaders write any exception to the console and
 * rethrow it, so callers still see the failure.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.NavigationDatabase.Foundation
{
    public partial class SqlReader
    {
        /// <summary>
        /// Always leaves TerminalNDBNavaids assigned when it returns: either the rows read from the
        /// table, or a new empty list when the table is absent. It never leaves the property
        /// unchanged.
        /// </summary>
        public void ImportTerminalNDBNavaid()
        {
            try
            {
                const string tableName = "TerminalNDBNavaid";

                // The existence check lets databases without this table still load, because the
                // SELECT built later would fail on a table name the server does not know.
                if (DoesTableExist(tableName))
                {
                    TerminalNDBNavaids = GetNDBNavaidsFromDatabase(tableName);
                }
                else
                {
                    TerminalNDBNavaids = new List<ENDBNavaid>();
                }
            }
            catch (Exception ex)
            {
                // A bare throw after logging rethrows the same exception with its original stack
                // trace, so callers see where the failure actually happened.
                Console.WriteLine(ex.ToString());
                throw;
            }
        }

        /// <summary>
        /// Reads every row of the named navaid table and returns one ENDBNavaid per row in
        /// ascending Id order. Each navaid is joined to its Point row for coordinates and text
        /// fields, and to an optional PointFRAStatus row. The table must have Id, NavAidClass and
        /// Point columns, because the ordinals are looked up by name and GetOrdinal throws when a
        /// column is missing.
        /// </summary>
        private List<ENDBNavaid> GetNDBNavaidsFromDatabase(string tableName)
        {

            try
            {
                // The row count only sets the list's initial capacity to avoid regrowth. It does
                // not limit how many rows are read, so a count that differs from the number of
                // rows read changes nothing but the allocation.
                var nRecords = CountRecordsInTable(tableName);

                List<ENDBNavaid> retVal = new List<ENDBNavaid>(nRecords);

                // tableName.* supplies the navaid's own Id and NavAidClass. Point.Id is aliased to
                // PointId so that the name "Id" resolves to the navaid table's column alone.
                string selectQuery = "SELECT " + tableName + ".*,  ";

                selectQuery += " Point.Id AS PointId, Point.Latitude, Point.Longitude, " +
                    " Point.FIR, Point.UIR, " +
                    " Point.Identifier, Point.ICAO, Point.MagneticVariation, Point.Frequency, Point.Name, ";

                // FRAStatus is the last select item and has no trailing comma, so the FROM clause
                // can follow it directly.
                selectQuery += " PointFRAStatus.FRAStatus ";

                selectQuery += " FROM [dbo].[" + tableName + "] ";

                selectQuery += " INNER JOIN [dbo].[Point] ON " + tableName + ".Point = Point.Id ";

                // The LEFT JOIN keeps navaids whose point has no status row; FRAStatus then comes
                // back NULL and is mapped to 0 below. Each matching status row yields its own
                // result row, so a point with two status rows produces two entries.
                selectQuery += " LEFT JOIN [dbo].[PointFRAStatus] ON Point.Id = PointFRAStatus.Point ";

                selectQuery += " ORDER BY [" + tableName + "].[Id] asc";

                using (var connection = new SqlConnection(ConnectionString))
                {
                    // Open the connection
                    connection.Open();

                    using (var command = new SqlCommand(selectQuery, connection))
                    {
                        using (var dataReader = command.ExecuteReader())
                        {
                            // Ordinals are resolved once, before the loop, so each row is read by
                            // integer position rather than by a name lookup per field.
                            var idColumnOrdinal = dataReader.GetOrdinal("Id");
                            var navAidClassColumnOrdinal = dataReader.GetOrdinal("NavAidClass");
                            var pointIdColumnOrdinal = dataReader.GetOrdinal("PointId");
                            var latitudeColumnOrdinal = dataReader.GetOrdinal("Latitude");
                            var longitudeColumnOrdinal = dataReader.GetOrdinal("Longitude");
                            var firColumnOrdinal = dataReader.GetOrdinal("FIR");
                            var uirColumnOrdinal = dataReader.GetOrdinal("UIR");
                            var identifierColumnOrdinal = dataReader.GetOrdinal("Identifier");
                            var icaoColumnOrdinal = dataReader.GetOrdinal("ICAO");
                            var magneticVariationColumnOrdinal = dataReader.GetOrdinal("MagneticVariation");
                            var frequencyColumnOrdinal = dataReader.GetOrdinal("Frequency");
                            var nameColumnOrdinal = dataReader.GetOrdinal("Name");
                            var freeRouteAirspaceStatusColumnOrdinal = dataReader.GetOrdinal("FRAStatus");

                            while (dataReader.Read())
                            {
                                // string.Intern makes equal strings share one instance across all
                                // loaded points, which saves memory when values such as FIR or UIR
                                // repeat often. ICAO alone is trimmed of surrounding whitespace
                                // here. GetString throws on a database NULL, so all of these
                                // columns must be non-null.
                                EPoint point = new EPoint(
                                        dataReader.GetInt32(pointIdColumnOrdinal),
                                        dataReader.GetDouble(latitudeColumnOrdinal),
                                        dataReader.GetDouble(longitudeColumnOrdinal),
                                        string.Intern(dataReader.GetString(firColumnOrdinal)),
                                        string.Intern(dataReader.GetString(uirColumnOrdinal)),
                                        string.Intern(dataReader.GetString(identifierColumnOrdinal)),
                                        string.Intern(dataReader.GetString(icaoColumnOrdinal).Trim()),
                                        string.Intern(dataReader.GetString(magneticVariationColumnOrdinal)),
                                        string.Intern(dataReader.GetString(frequencyColumnOrdinal)),
                                        string.Intern(dataReader.GetString(nameColumnOrdinal)));

                                var terminalNdbNavaidId = dataReader.GetInt32(idColumnOrdinal);
                                var navaidClass = dataReader.GetString(navAidClassColumnOrdinal);
                                // A missing status row gives NULL, which becomes 0. Cast to
                                // EPoint.FRAStatusType, this maps to whatever enum member has
                                // value 0.
                                var freeRouteAirspaceStatus = dataReader.IsDBNull(freeRouteAirspaceStatusColumnOrdinal) ? 0 : dataReader.GetInt32(freeRouteAirspaceStatusColumnOrdinal);

                                // The status is set through an object initializer, so it is
                                // assigned right after the constructor runs and before the navaid
                                // is added to the list.
                                retVal.Add(new ENDBNavaid(terminalNdbNavaidId, point, navaidClass) { FreeRouteAirspaceStatus = (EPoint.FRAStatusType)freeRouteAirspaceStatus });
                            }
                        }
                    }
                }

                return retVal;
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.ToString());
                throw;
            }

        }



        /// <summary>
        /// Import all terminal points from the SQL Server.
        /// This is done in a single query for simplicity.
        /// </summary>
        public void ImportTerminalPoint()
        {
            try
            {
                // Replaces TerminalPoints with a new list, using the table's row count as the
                // initial capacity.
                var nRecords = CountRecordsInTable("TerminalPoint");

                TerminalPoints = new List<ETerminalPoint>(nRecords);

                string selectQuery = "SELECT TerminalPoint.*,  ";

                selectQuery += " Point.Id AS PointId, Point.Latitude, Point.Longitude, " +
                         " Point.FIR, Point.UIR, " +
                         " Point.Identifier, Point.ICAO, Point.MagneticVariation, Point.Frequency, Point.Name, ";

                // Each of the three classification tables is optional. When a table exists, two
                // pieces are added: a CASE flag column here and a matching LEFT JOIN further down.
                // For example, if only TerminalWaypoint exists, the query gains just
                // IsTerminalWaypoint and one join, and the NDB and VHF flags are read as false.
                bool hasTerminalNdbNavaidTable = DoesTableExist("TerminalNDBNavaid");

                if (hasTerminalNdbNavaidTable)
                {
                    // The CASE gives 1 when the LEFT JOIN found a matching navaid row and 0 when
                    // it did not. The trailing comma is there because FRAStatus always follows, so
                    // the select list stays valid whichever flags are added.
                    selectQuery += " CASE WHEN TerminalNDBNavaid.Id IS NULL THEN 0 ELSE 1 END AS IsTerminalNdbNavaid, ";
                }


                bool hasTerminalVhfNavaidTable = DoesTableExist("TerminalVHFNavaid");

                if (hasTerminalVhfNavaidTable)
                {
                    selectQuery += " CASE WHEN TerminalVHFNavaid.Id IS NULL THEN 0 ELSE 1 END AS IsTerminalVhfNavaid, ";
                }



                bool hasTerminalWaypointTable = DoesTableExist("TerminalWaypoint");

                if (hasTerminalWaypointTable)
                {
                    selectQuery += " CASE WHEN TerminalWaypoint.Id IS NULL THEN 0 ELSE 1 END AS IsTerminalWaypoint, ";
                }


                selectQuery += " PointFRAStatus.FRAStatus ";

                // TerminalPoint.* brings Id and Airport. Point.Id is aliased to PointId, and the
                // optional tables appear only inside CASE expressions, so "Id" resolves to
                // TerminalPoint.Id alone.
                selectQuery += " FROM [dbo].[TerminalPoint] ";

                selectQuery += " INNER JOIN [dbo].[Point] ON TerminalPoint.Point = Point.Id ";

                selectQuery += " LEFT JOIN [dbo].[PointFRAStatus] ON Point.Id = PointFRAStatus.Point ";

                // These joins must stay paired with the CASE columns above, because a CASE that
                // names a table without its join would reference an unknown table. A point
                // matching several rows in one of these tables produces one terminal point entry
                // per match.
                if (hasTerminalNdbNavaidTable)
                {
                    selectQuery += " LEFT JOIN [dbo].[TerminalNDBNavaid] ON Point.Id = TerminalNDBNavaid.Point ";
                }

                if (hasTerminalVhfNavaidTable)
                {
                    selectQuery += " LEFT JOIN [dbo].[TerminalVHFNavaid] ON Point.Id = TerminalVHFNavaid.Point ";
                }

                if (hasTerminalWaypointTable)
                {
                    selectQuery += " LEFT JOIN [dbo].[TerminalWaypoint] ON Point.Id = TerminalWaypoint.Point  ";
                }

                selectQuery += " ORDER BY [TerminalPoint].[Id] asc";

                using (var connection = new SqlConnection(ConnectionString))
                {
                    // Open the connection
                    connection.Open();

                    using (var command = new SqlCommand(selectQuery, connection))
                    {
                        using (var dataReader = command.ExecuteReader())
                        {
                            var idColumnOrdinal = dataReader.GetOrdinal("Id");
                            var airportColumnOrdinal = dataReader.GetOrdinal("Airport");
                            var pointIdColumnOrdinal = dataReader.GetOrdinal("PointId");
                            var latitudeColumnOrdinal = dataReader.GetOrdinal("Latitude");
                            var longitudeColumnOrdinal = dataReader.GetOrdinal("Longitude");
                            var firColumnOrdinal = dataReader.GetOrdinal("FIR");
                            var uirColumnOrdinal = dataReader.GetOrdinal("UIR");
                            var identifierColumnOrdinal = dataReader.GetOrdinal("Identifier");
                            var icaoColumnOrdinal = dataReader.GetOrdinal("ICAO");
                            var magneticVariationColumnOrdinal = dataReader.GetOrdinal("MagneticVariation");
                            var frequencyColumnOrdinal = dataReader.GetOrdinal("Frequency");
                            var nameColumnOrdinal = dataReader.GetOrdinal("Name");
                            // -1 marks an ordinal that was not looked up. It is read only under
                            // the same hasTerminal…Table flag that assigns it, so the sentinel is
                            // never passed to the reader.
                            var isTerminalNdbNavaidColumnOrdinal = -1;

                            if (hasTerminalNdbNavaidTable)
                            {
                                isTerminalNdbNavaidColumnOrdinal = dataReader.GetOrdinal("IsTerminalNdbNavaid");
                            }

                            var isTerminalVhfNavaidColumnOrdinal = -1;

                            if (hasTerminalVhfNavaidTable)
                            {
                                isTerminalVhfNavaidColumnOrdinal = dataReader.GetOrdinal("IsTerminalVhfNavaid");
                            }

                            var isTerminalWaypointColumnOrdinal = -1;

                            if (hasTerminalWaypointTable)
                            {
                                isTerminalWaypointColumnOrdinal = dataReader.GetOrdinal("IsTerminalWaypoint");
                            }

                            var freeRouteAirspaceStatusColumnOrdinal = dataReader.GetOrdinal("FRAStatus");

                            while (dataReader.Read())
                            {
                                // "Id" here is TerminalPoint.Id, which becomes the
                                // ETerminalPoint's own id. The point keeps the separate PointId.
                                var terminalPointId = dataReader.GetInt32(idColumnOrdinal);
                                EPoint point = new EPoint(
                                        dataReader.GetInt32(pointIdColumnOrdinal),
                                        dataReader.GetDouble(latitudeColumnOrdinal),
                                        dataReader.GetDouble(longitudeColumnOrdinal),
                                        string.Intern(dataReader.GetString(firColumnOrdinal)),
                                        string.Intern(dataReader.GetString(uirColumnOrdinal)),
                                        string.Intern(dataReader.GetString(identifierColumnOrdinal)),
                                        string.Intern(dataReader.GetString(icaoColumnOrdinal).Trim()),
                                        string.Intern(dataReader.GetString(magneticVariationColumnOrdinal)),
                                        string.Intern(dataReader.GetString(frequencyColumnOrdinal)),
                                        string.Intern(dataReader.GetString(nameColumnOrdinal)));
                                var freeRouteAirspaceStatus = dataReader.IsDBNull(freeRouteAirspaceStatusColumnOrdinal) ? 0 : dataReader.GetInt32(freeRouteAirspaceStatusColumnOrdinal);

                                var isTerminalNdbNavaid = false;

                                if (hasTerminalNdbNavaidTable)
                                {
                                    // The CASE literals 0 and 1 come back as an int, so GetInt32
                                    // reads them directly. Any nonzero value counts as true.
                                    isTerminalNdbNavaid = dataReader.GetInt32(isTerminalNdbNavaidColumnOrdinal) != 0;
                                }

                                bool isTerminalVhfNavaid = false;

                                if (hasTerminalVhfNavaidTable)
                                {
                                    isTerminalVhfNavaid = dataReader.GetInt32(isTerminalVhfNavaidColumnOrdinal) != 0;
                                }

                                var isTerminalWaypoint = false;

                                if (hasTerminalWaypointTable)
                                {
                                    isTerminalWaypoint = dataReader.GetInt32(isTerminalWaypointColumnOrdinal) != 0;
                                }



                                // The airport is found in IdToAirport by the row's Airport id, so
                                // that map has to be filled with every referenced airport before
                                // this method runs. PointType is derived from the three flags with
                                // the precedence described below.
                                var termPoint = new ETerminalPoint(
                                    terminalPointId,
                                    point,
                                    IdToAirport[dataReader.GetInt32(airportColumnOrdinal)])
                                { FreeRouteAirspaceStatus = (EPoint.FRAStatusType)freeRouteAirspaceStatus, PointType = GetTerminalPointType(isTerminalNdbNavaid, isTerminalVhfNavaid, isTerminalWaypoint) };

                                TerminalPoints.Add(termPoint);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.ToString());
                throw;
            }

        }

        /// <summary>
        /// Returns a single type string even when a point appears in several classification tables.
        /// NDB wins over VHF, and VHF wins over waypoint. For example, flags (false, true, true)
        /// return TerminalVhfTypeString. With all three flags false, the result is the empty
        /// string.
        /// </summary>
        private string GetTerminalPointType(bool isTerminalNdbNavaid, bool isTerminalVhfNavaid, bool isTerminalWaypoint)
        {
            if (isTerminalNdbNavaid)
                return ETerminalPoint.TerminalNdbTypeString;

            if (isTerminalVhfNavaid)
                return ETerminalPoint.TerminalVhfTypeString;

            if (isTerminalWaypoint)
                return ETerminalPoint.TerminalWaypointTypeString;

            return string.Empty;
        }


        /// <summary>
        /// Reads every Point row into a new dictionary keyed by point id and returns it; the reader
        /// does not keep the result. Unlike the terminal loaders, this method does not join FRA
        /// status and does not trim ICAO. There is no ORDER BY, so insertion order follows whatever
        /// order the server returns.
        /// </summary>
        public Dictionary<int, IPoint> ImportAllPoints()
        {
            Dictionary<int, IPoint> dict = new Dictionary<int, IPoint>();
            try
            {
                var nRecords = CountRecordsInTable("Point");

                // The dictionary is sized from the Point row count to avoid rehashing while it is
                // filled.
                dict = new Dictionary<int, IPoint>(nRecords);

                string selectQuery = "SELECT Point.Id AS PointId, Point.Latitude, Point.Longitude, " +
                                     " Point.FIR, Point.UIR, " +
                                     " Point.Identifier, Point.ICAO, Point.MagneticVariation, Point.Frequency, Point.Name ";

                selectQuery += " FROM [dbo].[Point] ";

                using (var connection = new SqlConnection(ConnectionString))
                {
                    // Open the connection
                    connection.Open();

                    using (var command = new SqlCommand(selectQuery, connection))
                    {
                        using (var dataReader = command.ExecuteReader())
                        {
                            var pointIdColumnOrdinal = dataReader.GetOrdinal("PointId");
                            var latitudeColumnOrdinal = dataReader.GetOrdinal("Latitude");
                            var longitudeColumnOrdinal = dataReader.GetOrdinal("Longitude");
                            var firColumnOrdinal = dataReader.GetOrdinal("FIR");
                            var uirColumnOrdinal = dataReader.GetOrdinal("UIR");
                            var identifierColumnOrdinal = dataReader.GetOrdinal("Identifier");
                            var icaoColumnOrdinal = dataReader.GetOrdinal("ICAO");
                            var magneticVariationColumnOrdinal = dataReader.GetOrdinal("MagneticVariation");
                            var frequencyColumnOrdinal = dataReader.GetOrdinal("Frequency");
                            var nameColumnOrdinal = dataReader.GetOrdinal("Name");



                            while (dataReader.Read())
                            {
                                var point = new EPoint(
                                        dataReader.GetInt32(pointIdColumnOrdinal),
                                        dataReader.GetDouble(latitudeColumnOrdinal),
                                        dataReader.GetDouble(longitudeColumnOrdinal),
                                        string.Intern(dataReader.GetString(firColumnOrdinal)),
                                        string.Intern(dataReader.GetString(uirColumnOrdinal)),
                                        string.Intern(dataReader.GetString(identifierColumnOrdinal)),
                                        string.Intern(dataReader.GetString(icaoColumnOrdinal)),
                                        string.Intern(dataReader.GetString(magneticVariationColumnOrdinal)),
                                        string.Intern(dataReader.GetString(frequencyColumnOrdinal)),
                                        string.Intern(dataReader.GetString(nameColumnOrdinal)));

                                // The key is the Id just read into the point. Dictionary.Add
                                // throws ArgumentException on a duplicate key, which the catch
                                // block then logs and rethrows.
                                dict.Add(point.Id, point);


                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.ToString());
                throw;
            }


            return dict;




        }



        /// <summary>
        /// Load the SIDSTAR parts of the given SID/STARs from the SQL Server
        /// </summary>

        private void LoadSIDSTARPart(Dictionary<int, ESIDSTAR> sidStarCollection)
        {
            try
            {
                // Returning early on a null or empty collection also keeps the query below from
                // being built with an empty IN (), which SQL Server rejects as a syntax error.
                if (sidStarCollection == null || !sidStarCollection.Any())
                    return;

                // Produces the dictionary keys as comma-separated text. For example, keys 5, 9 and
                // 12 become "5, 9, 12", and that text is placed inside the IN list of the WHERE
                // clause.
                var sidstarIdList = GetSIDSTARIdList(sidStarCollection);

                // SIDSTARComposite links each SIDSTAR to its parts. A part linked to two requested
                // SIDSTARs comes back twice, and a separate ESIDSTARPart object is created for
                // each SIDSTAR.
                string selectQuery = "SELECT SIDSTARComposite.SIDSTAR, SIDSTARPart.* ";

                selectQuery += " FROM [dbo].[SIDSTARComposite] ";

                selectQuery += " INNER JOIN [dbo].[SIDSTARPart] ON SIDSTARComposite.SIDSTARPart = SIDSTARPart.Id ";

                selectQuery += string.Format(" WHERE SIDSTARComposite.SIDSTAR IN ({0}) ", sidstarIdList);

                // Sorting by SIDSTAR groups each SIDSTAR's rows together, so the cached sidStar is
                // looked up once per group. Results would still be correct unsorted; there would
                // only be more lookups.
                selectQuery += " ORDER BY SIDSTAR ";

                using (var connection = new SqlConnection(ConnectionString))
                {
                    // Open the connection
                    connection.Open();

                    using (var command = new SqlCommand(selectQuery, connection))
                    {
                        using (var dataReader = command.ExecuteReader())
                        {
                            // Caches the ESIDSTAR of the previous row, so the dictionary is
                            // consulted only when the SIDSTAR id changes.
                            ESIDSTAR sidStar = null;
                            var sidStarIdColumnOrd = dataReader.GetOrdinal("SIDSTAR");
                            var idColumnOrd = dataReader.GetOrdinal("Id");
                            var nameColumnOrd = dataReader.GetOrdinal("Identifier");
                            var typeColumnOrd = dataReader.GetOrdinal("Type");
                            var transitionTypeColumnOrd = dataReader.GetOrdinal("TransitionType");
                            var byATCColumnOrd = dataReader.GetOrdinal("ByATC");
                            var jetPropColumnOrd = dataReader.GetOrdinal("JetProp");



                            while (dataReader.Read())
                            {
                                var sidStarId = dataReader.GetInt32(sidStarIdColumnOrd);

                                if (sidStar == null ||
                                    sidStar.Id != sidStarId)
                                {
                                    // Every returned SIDSTAR id comes from the IN list built from
                                    // this dictionary's keys, so the indexer finds it.
                                    sidStar = sidStarCollection[sidStarId];
                                }
                                // The part's name is taken from the Identifier column. Type,
                                // TransitionType, ByATC and JetProp are passed as raw integers.
                                var sidStarPart = new ESIDSTARPart(
                                    dataReader.GetInt32(idColumnOrd),
                                    string.Intern(dataReader.GetString(nameColumnOrd)),
                                    dataReader.GetInt32(typeColumnOrd),
                                    dataReader.GetInt32(transitionTypeColumnOrd),
                                    dataReader.GetInt32(byATCColumnOrd),
                                    dataReader.GetInt32(jetPropColumnOrd)
                                    );

                                sidStar.AddPart(sidStarPart);

                            }
                        }
                    }
                }



                // Paths and runways both find parts through GetSidStarPartById, so they can only
                // run after the loop above has added the parts. The removal comes last because a
                // part's points are attached only by LoadSIDSTARPartPath.
                LoadSIDSTARPartPath(sidStarCollection);

                LoadSIDSTARPartRunways(sidStarCollection);

                RemovePartsWithNoPoints(sidStarCollection);

            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.ToString());
                throw;
            }
        }



        /// <summary>
        /// Asks each SIDSTAR to drop its parts that have no points. The null-conditional call skips
        /// null dictionary values instead of throwing.
        /// </summary>
        private void RemovePartsWithNoPoints(Dictionary<int, ESIDSTAR> sidStarCollection)
        {
            if (sidStarCollection == null || !sidStarCollection.Any())
                return;

            foreach (var sidStar in sidStarCollection.Values)
            {
                sidStar?.RemovePartsWithNoPoints();
            }
        }

        /// <summary>
        /// Joins the dictionary keys with ", " in enumeration order, which does not matter inside
        /// an IN list. An empty dictionary gives an empty string; callers return before reaching
        /// this in that case.
        /// </summary>
        private string GetSIDSTARIdList(Dictionary<int, ESIDSTAR> sidStarCollection)
        {
            var sidStarIdList = string.Empty;

            foreach (var sidStar in sidStarCollection)
            {
                // The first key is written without a separator. The list can be empty only before
                // the first key is added, because an int's string form is never empty.
                if (string.IsNullOrEmpty(sidStarIdList))
                {
                    sidStarIdList = sidStar.Key.ToString();
                }
                else
                {
                    sidStarIdList = sidStarIdList + ", " + sidStar.Key.ToString();
                }
            }

            return sidStarIdList;
        }

        /// <summary>
        /// Fills the Path of each loaded part with its points, for every requested SIDSTAR, using a
        /// single query. Rows are collected into one list per (SIDSTAR, part) group, and the list
        /// is wrapped in an ESIDSTARPath when the group ends. The method needs the parts already
        /// added by LoadSIDSTARPart, because parts are found by id on each SIDSTAR.
        /// </summary>
        private void LoadSIDSTARPartPath(Dictionary<int, ESIDSTAR> sidStarCollection)
        {
            try
            {
                // The debug message is written before the null and empty check, so it appears even
                // when there is nothing to load.
                m_Log.Debug($"Loading SIDSTARPartPaths for SidStarCollection");

                if (sidStarCollection == null || !sidStarCollection.Any())
                    return;

                // SID/STAR point table might contain LegType column.
                var isSidStarTableValid = DoesTableContainColumn("SIDSTARPoint", "LegType");

                var sidstarIdList = GetSIDSTARIdList(sidStarCollection);

                // SIDSTARPoint.Id is aliased to SIDSTARPointId and Point.Id to PointId, so the two
                // Id columns stay apart in the result.
                string selectQuery = "SELECT SIDSTARComposite.SIDSTAR, SIDSTARComposite.SIDSTARPart, SIDSTARPoint.Id AS SIDSTARPointId, SIDSTARPoint.AltitudeType, SIDSTARPoint.Altitude, SIDSTARPoint.Altitude2, SIDSTARPoint.DescCode, ";

                // When the LegType column is missing, it is neither selected nor read, and each
                // point keeps whatever LegType ESIDSTARPoint starts with.
                if (isSidStarTableValid)
                {
                    selectQuery += " SIDSTARPoint.LegType, ";
                }

                selectQuery += " Point.Id AS PointId, Point.Latitude, Point.Longitude, Point.FIR, Point.UIR, Point.Identifier, Point.ICAO, Point.MagneticVariation, Point.Frequency, Point.Name ";

                selectQuery += " FROM [dbo].[SIDSTARComposite] ";

                // The inner joins run from SIDSTAR to part, to path entries, to SIDSTARPoint and
                // then to Point. A part with no path entries returns no rows here, so this method
                // never sets its Path.
                selectQuery += " INNER JOIN [dbo].[SIDSTARPartPathComposite] ON SIDSTARComposite.SIDSTARPart = SIDSTARPartPathComposite.SIDSTARPart ";

                selectQuery += " INNER JOIN [dbo].[SIDSTARPoint] ON SIDSTARPartPathComposite.SIDSTARPoint = SIDSTARPoint.Id ";

                selectQuery += " INNER JOIN [dbo].[Point] ON SIDSTARPoint.Point = Point.Id ";

                selectQuery += string.Format(" WHERE SIDSTARComposite.SIDSTAR IN ({0}) ", sidstarIdList);

                // Within one part, [Order] sorts the rows so that points are added to the path
                // list in path order.
                selectQuery += " ORDER BY [SIDSTARComposite].SIDSTAR, [SIDSTARComposite].SIDSTARPart, [SIDSTARPartPathComposite].[Order] ";

                using (var connection = new SqlConnection(ConnectionString))
                {
                    // Open the connection
                    connection.Open();

                    using (var command = new SqlCommand(selectQuery, connection))
                    {
                        // No time out for this one.
                        command.CommandTimeout = 0;

                        // This state carries over from one row to the next: the current SIDSTAR,
                        // the current part, and the points collected for that part so far.
                        ESIDSTAR sidStar = null;
                        ESIDSTARPart sidstarPart = null;
                        var sidStarPoints = new List<ESIDSTARPoint>();

                        using (var dataReader = command.ExecuteReader())
                        {
                            var sidStarIdColumnOrd = dataReader.GetOrdinal("SIDSTAR");
                            var sidStarPartColumnOrd = dataReader.GetOrdinal("SIDSTARPart");
                            var altitudeTypeColumnOrd = dataReader.GetOrdinal("AltitudeType");
                            var altitudeColumnOrd = dataReader.GetOrdinal("Altitude");
                            var altitude2ColumnOrd = dataReader.GetOrdinal("Altitude2");
                            var descCodeColumnOrd = dataReader.GetOrdinal("DescCode");
                            var sidStarPointIdColumnOrd = dataReader.GetOrdinal("SIDSTARPointId");
                            var pointIdColumnOrd = dataReader.GetOrdinal("PointId");
                            var latitudeColOrd = dataReader.GetOrdinal("Latitude");
                            var longitudeColOrd = dataReader.GetOrdinal("Longitude");
                            var firColumnOrd = dataReader.GetOrdinal("FIR");
                            var uirColumnOrd = dataReader.GetOrdinal("UIR");
                            var identifierColOrd = dataReader.GetOrdinal("Identifier");
                            var icaoColOrd = dataReader.GetOrdinal("ICAO");
                            var magneticVariationColOrd = dataReader.GetOrdinal("MagneticVariation");
                            var frequencyColOrd = dataReader.GetOrdinal("Frequency");
                            var nameColOrd = dataReader.GetOrdinal("Name");

                            var legTypeColumnOrd = -1;

                            if (isSidStarTableValid)
                            {
                                legTypeColumnOrd = dataReader.GetOrdinal("LegType");
                            }

                            while (dataReader.Read())
                            {
                                var sidStarId = dataReader.GetInt32(sidStarIdColumnOrd);
                                var sidStarPart = dataReader.GetInt32(sidStarPartColumnOrd);

                                // A part's collected points become its path only when the part id
                                // or the SIDSTAR changes. This relies on the ORDER BY sorting rows by SIDSTAR,
                                // then by part, then by path Order. Without that sort, one part's
                                // points would be split across several paths, and each later path
                                // would overwrite the earlier one.
                                if (sidStar != null &&
                                    sidstarPart != null &&
                                    (sidstarPart.Id != sidStarPart || sidStar.Id != sidStarId))
                                {
                                    // Closes the previous group. For example, with rows (S1,P1),
                                    // (S1,P1), (S1,P2), the third row gives P1 a path of two
                                    // points and starts an empty list for P2.
                                    sidstarPart.Path = new ESIDSTARPath(sidstarPart, sidStarPoints);

                                    sidStarPoints = new List<ESIDSTARPoint>();
                                }

                                if (sidStar == null ||
                                    sidStar.Id != sidStarId)
                                {
                                    // Clearing the part when the SIDSTAR changes makes the next
                                    // lookup happen on the new SIDSTAR's object. Each SIDSTAR
                                    // holds its own part objects, even for a shared part id.
                                    sidStar = sidStarCollection[sidStarId];
                                    sidstarPart = null;
                                }

                                // Looked up again only when the part id or the SIDSTAR changes.
                                // GetSidStarPartById may return null, and then every row of that
                                // part is skipped until the id changes.
                                if (sidstarPart == null ||
                                    sidstarPart.Id != sidStarPart)
                                {
                                    sidstarPart = sidStar.GetSidStarPartById(sidStarPart);
                                }


                                // Rows are skipped while no part object was found. No points were
                                // collected for the missing part, so the flush condition above has
                                // nothing to lose when it ignores that part.
                                if (sidstarPart != null)
                                {
                                    var point = new EPoint(
                                                        dataReader.GetInt32(pointIdColumnOrd),
                                                        dataReader.GetDouble(latitudeColOrd),
                                                        dataReader.GetDouble(longitudeColOrd),
                                                        string.Intern(dataReader.GetString(firColumnOrd)),
                                                        string.Intern(dataReader.GetString(uirColumnOrd)),
                                                        string.Intern(dataReader.GetString(identifierColOrd)),
                                                        string.Intern(dataReader.GetString(icaoColOrd)),
                                                        string.Intern(dataReader.GetString(magneticVariationColOrd)),
                                                        string.Intern(dataReader.GetString(frequencyColOrd)),
                                                        string.Intern(dataReader.GetString(nameColOrd)));

                                    // Altitude type and both altitude values are kept as text, not
                                    // numbers, and are interned because the same values recur
                                    // across many points.
                                    var altitudeType = string.Intern(dataReader.GetString(altitudeTypeColumnOrd));
                                    var altitude = string.Intern(dataReader.GetString(altitudeColumnOrd));
                                    var altitude2 = string.Intern(dataReader.GetString(altitude2ColumnOrd));

                                    var sidStarPoint = new ESIDSTARPoint(
                                        dataReader.GetInt32(sidStarPointIdColumnOrd),
                                        point,
                                        altitudeType,
                                        altitude,
                                        altitude2,
                                        string.Intern(dataReader.GetString(descCodeColumnOrd)));

                                    if (isSidStarTableValid)
                                    {
                                        // The integer is cast to ProcedureLegType without
                                        // checking. A value with no defined enum member still
                                        // casts without error.
                                        sidStarPoint.LegType = (ProcedureLegType)dataReader.GetInt32(legTypeColumnOrd);
                                    }

                                    sidStarPoints.Add(sidStarPoint);
                                }


                            }

                            // The last group has no following row to trigger the flush, so its
                            // points are assigned here. When the query returned no rows, both
                            // references are still null and nothing is set.
                            if (sidStar != null && sidstarPart != null)
                            {
                                sidstarPart.Path = new ESIDSTARPath(sidstarPart, sidStarPoints);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.ToString());
                throw;
            }
        }

        /// <summary>
        /// Adds a Runway object to the Runway collection of each part, for every row in
        /// SIDSTARPartRunwayComposite that belongs to a requested SIDSTAR. It reads the reader's
        /// Runways by id, so that collection must already hold every referenced runway.
        /// </summary>
        private void LoadSIDSTARPartRunways(Dictionary<int, ESIDSTAR> sidStarCollection)
        {
            try
            {
                if (sidStarCollection == null || !sidStarCollection.Any())
                    return;

                var sidstarIdList = GetSIDSTARIdList(sidStarCollection);

                // SIDSTARPartRunwayComposite.* supplies the Runway and SIDSTARPart columns.
                // Joining through SIDSTARComposite adds the SIDSTAR id, so a shared part gets one
                // row for each SIDSTAR that uses it.
                string selectQuery = "SELECT [SIDSTARComposite].SIDSTAR, [SIDSTARPartRunwayComposite].* ";


                selectQuery += " FROM [dbo].[SIDSTARComposite] ";

                selectQuery += " INNER JOIN [dbo].[SIDSTARPartRunwayComposite] ON SIDSTARComposite.SIDSTARPart = SIDSTARPartRunwayComposite.SIDSTARPart ";

                selectQuery += string.Format(" WHERE SIDSTARComposite.SIDSTAR IN ({0}) ", sidstarIdList);

                selectQuery += " ORDER BY [SIDSTARComposite].[SIDSTAR], [SIDSTARPartRunwayComposite].SIDSTARPart ";

                using (var connection = new SqlConnection(ConnectionString))
                {
                    // Open the connection
                    connection.Open();

                    using (var command = new SqlCommand(selectQuery, connection))
                    {
                        using (var dataReader = command.ExecuteReader())
                        {

                            var sidStarColumnOrd = dataReader.GetOrdinal("SIDSTAR");
                            ESIDSTAR sidStar = null;


                            var runwayIdColumnOrd = dataReader.GetOrdinal("Runway");
                            var sidStarPartColumnOrd = dataReader.GetOrdinal("SIDSTARPart");




                            while (dataReader.Read())
                            {
                                var sidStarId = dataReader.GetInt32(sidStarColumnOrd);

                                // Because the rows are ordered by SIDSTAR, this lookup runs once
                                // per SIDSTAR group instead of once per row.
                                if (sidStar == null || sidStar.Id != sidStarId)
                                {
                                    sidStar = sidStarCollection[sidStarId];
                                }

                                var tmpRunway = Runways[dataReader.GetInt32(runwayIdColumnOrd)];
                                // The part is found on this SIDSTAR's own object. When no part
                                // with that id is registered, the lookup gives null and the row is
                                // ignored.
                                var tmpSidStarPart = sidStar.GetSidStarPartById(dataReader.GetInt32(sidStarPartColumnOrd));

                                if (tmpSidStarPart != null)
                                    tmpSidStarPart.Runway.Add(tmpRunway);
                            }


                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.ToString());
                throw;
            }
        }

        /// <summary>
        /// First decides how airway segments are sorted, then runs the import steps in a fixed
        /// order: airways, segments, area codes, merging, and cruise tables. The connection used
        /// for the probe is closed before those steps start.
        /// </summary>
        public void ImportAirwaysAndSegments()
        {
            m_UseDescriptionCodeAsSortOrderInAirwaySegments = true;

            try
            {
                using (var connection = new SqlConnection(ConnectionString))
                {
                    // Open the connection
                    connection.Open();

                    // EXISTS stops at the first segment with a NULL [Order]. For example, one NULL
                    // row gives 0, so segments are sorted by description code. An empty table, or
                    // one where no row has NULL, gives 1, so the [Order] column is used.
                    using (var command = new SqlCommand("SELECT CASE WHEN EXISTS(SELECT * FROM [dbo].[AirwaySegment] WHERE [Order] IS NULL) THEN 0 ELSE 1 END AS UseOrderColumn", connection))
                    {
                        // ExecuteScalar returns an object. The CASE literals are ints, so the
                        // unboxing cast to int succeeds.
                        var useOrderColumnExists = (int)command.ExecuteScalar();

                        m_UseDescriptionCodeAsSortOrderInAirwaySegments = (useOrderColumnExists == 0);
                    }
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.ToString());
                throw;
            }

            // These calls run after the sort mode is set and sit outside the try above, so their
            // failures are not logged by this method's handler. ImportAirways comes first and
            // fills Airways and IdToAirway.
            ImportAirways();
            ImportAirwaySegments();
            ImportAirwayAreaCodes();
            MergeAirways();
            ImportAirwaySegmentCruiseTables();
        }

        /// <summary>
        /// Replaces both Airways and IdToAirway with new collections, sized by the Airway row
        /// count. The two collections share the same EAirway instances, so a change made through
        /// one is seen through the other.
        /// </summary>
        private void ImportAirways()
        {
            try
            {
                var nRecords = CountRecordsInTable("Airway");

                Airways = new List<EAirway>(nRecords);
                IdToAirway = new Dictionary<int, EAirway>(nRecords);

                using (var connection = new SqlConnection(ConnectionString))
                {
                    // Open the connection
                    connection.Open();

                    // Ordering by Id fills the Airways list in ascending id order.
                    string selectQuery = "SELECT * FROM [dbo].[Airway] ORDER BY [Id] asc";

                    using (var command = new SqlCommand(selectQuery, connection))
                    {
                        using (var dataReader = command.ExecuteReader())
                        {
                            var idColumnOrdinal = dataReader.GetOrdinal("Id");
                            var identifierColumnOrdinal = dataReader.GetOrdinal("Identifier");
                            var areaCodeColumnOrdinal = dataReader.GetOrdinal("AreaCode");

                            while (dataReader.Read())
                            {
                                var airway = new EAirway(
                                    dataReader.GetInt32(idColumnOrdinal),
                                    string.Intern(dataReader.GetString(identifierColumnOrdinal)),
                                    string.Intern(dataReader.GetString(areaCodeColumnOrdinal)));

                                Airways.Add(airway);

                                // Id is read again from the same row, so it equals the airway's
                                // id. Dictionary.Add throws on a duplicate Id, and the catch block
                                // then logs and rethrows the exception, with the list already
                                // holding that airway.
                                IdToAirway.Add(dataReader.GetInt32(idColumnOrdinal), airway);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.ToString());
                throw;
            }
        }
    }
}
