/*
 * Reads departure points, arrival points, SIDs, STARs and approaches for airports from SQL Server.
 * It turns them into ESIDSTAR entities, identifier lists or lookup dictionaries. Each method opens
 * its own SqlConnection from ConnectionString, runs one query and reads rows through column
 * ordinals fetched once. It disposes everything before returning, so nothing is kept between
 * calls. Per-airport queries filter on the airport's point identifier through a parameter, while
 * type filters are built from enum integers. The object loaders collect results in dictionaries
 * keyed by database Id, and the all-airport loaders rely on ORDER BY to group consecutive rows.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry;


namespace SelnoTix.NavigationDatabase.Foundation
{
    /// <summary>
    /// Class that handles direct communication with the database
    /// </summary>
    public partial class SqlReader
    {

        /// <summary>
        /// Internal method to load departure points for an airport
        /// </summary>
        /// <param name="departureAirport">Please enter a departure airport</param>
        /// <returns>Returns a list where points is a departure point, returns empty list of points if departure airport param is null</returns>
        public IEnumerable<ESIDSTAR> LoadDepPointsList(EAirport departureAirport)
        {
            // Each DepPoints row becomes its own single-part, single-point ESIDSTAR, keyed here by
            // the DepPoints row Id. A null airport returns the empty Values collection without
            // touching the database.
            Dictionary<int, ESIDSTAR> departurePoints = new Dictionary<int, ESIDSTAR>();
            if (departureAirport == null) {
                return departurePoints.Values;
            }
            
            // Without this check, a database that lacks the DepPoints table would fail on the
            // SELECT. With it, the caller gets an empty result instead.
            if (!DoesTableExist("DepPoints"))
            {
                return departurePoints.Values;
            }
            string departureAirportPointIdentifier = departureAirport.Identifier;
            try
            {
                // Point is joined twice. The alias AirportPoint is the airport's own point and is
                // used only to filter by identifier. The unaliased Point is the departure point
                // whose columns are read. Point.Identifier is selected again as
                // Arinc424Identifier, so the procedure's identifier and its ARINC identifier come
                // out as the same text. Point.Id is renamed PointId so that the name "Id" refers
                // to the DepPoints column.
                string depPointCommandString = "SELECT [DepPoints].*, Point.Identifier As Arinc424Identifier, ";
                depPointCommandString += " Point.Id As PointId, Point.Latitude, Point.Longitude, Point.FIR, Point.UIR, Point.Identifier, Point.ICAO, Point.MagneticVariation, Point.Frequency, Point.Name ";
                depPointCommandString += " FROM [dbo].[DepPoints] ";
                depPointCommandString += " INNER JOIN [dbo].[Airport] ";
                depPointCommandString += " ON [DepPoints].[Airport] = [Airport].[Id] ";
                depPointCommandString += " INNER JOIN [dbo].[Point] AirportPoint ";
                depPointCommandString += " ON [Airport].[Point] = AirportPoint.[Id] ";
                depPointCommandString += " INNER JOIN [dbo].[Point] ";
                depPointCommandString += " ON [DepPoints].[Point] = Point.[Id] ";
                depPointCommandString += " WHERE [AirportPoint].[Identifier] = @AirportIdentifier";
                depPointCommandString += " ORDER BY [DepPoints].[Id] asc";
                // A fresh connection per call, closed by the using block even when reading throws.
                using (SqlConnection depPointConnection = new SqlConnection(ConnectionString))
                {
                    depPointConnection.Open();

                    using (SqlCommand depPointCommand = new SqlCommand(depPointCommandString, depPointConnection))
                    {
                        // A null airport Identifier is replaced so the parameter always carries a
                        // value when the command runs.
                        depPointCommand.Parameters.AddWithValue("@AirportIdentifier", departureAirportPointIdentifier ?? string.Empty);
                        using (SqlDataReader depPointReader = depPointCommand.ExecuteReader())
                        {
                            // Ordinals are resolved once, before the loop, so each row is read by
                            // index instead of by name. GetOrdinal returns the first column with a
                            // matching name in the select list.
                            int idPointColumnId = depPointReader.GetOrdinal("Id");
                            int arinc424IdentifierId = depPointReader.GetOrdinal("Arinc424Identifier");
                            int pointIdPointColumnId = depPointReader.GetOrdinal("PointId");
                            int latColumnId = depPointReader.GetOrdinal("Latitude");
                            int lonColumnId = depPointReader.GetOrdinal("Longitude");
                            int firPointColumnId = depPointReader.GetOrdinal("FIR");
                            int uirPointColumnId = depPointReader.GetOrdinal("UIR");
                            int identifierPointColumnId = depPointReader.GetOrdinal("Identifier");
                            int icaoPointColumnId = depPointReader.GetOrdinal("ICAO");
                            int magneticVariationPointColumnId = depPointReader.GetOrdinal("MagneticVariation");
                            int frequencyPointColumnId = depPointReader.GetOrdinal("Frequency");
                            int namePointColumnId = depPointReader.GetOrdinal("Name");
                            // These values are the same for every row because the query reads no
                            // procedure kind, engine, RNAV or restriction data. The kind is SID,
                            // the type value 5 is passed on as is, engines and RNAV are Unknown,
                            // and all restriction strings are empty.
                            int sidOrStarType = (int)ESIDSTAR.SIDOrSTAR.SID;
                            int sidStarType = 5;
                            int numEngines = (int)Enums.ENumberOfEngines.Unknown;
                            int rnavType = (int)ESIDSTAR.RNAVType.Unknown;
                            string speedRestriction = "";
                            string altitudeRestriction = "";
                            string vectorHeading = "";
                            string verticalAngle = "";
                            while (depPointReader.Read())
                            {
                                // The procedure is named after the departure point and typed
                                // MultiDeparture. string.Intern makes repeated identifiers across
                                // many rows share one string instance.
                                ESIDSTAR departurePoint = new ESIDSTAR(departureAirport,
                                    string.Intern(depPointReader.GetString(identifierPointColumnId)),
                                    string.Intern(depPointReader.GetString(arinc424IdentifierId)), (int)ESIDSTAR.SIDSTARType.MultiDeparture);
                                
                                // The part takes the DepPoints row Id, not the Point Id, together
                                // with the fixed kind, type, engine and RNAV values set above.
                                ESIDSTARPart departurePart = new ESIDSTARPart(depPointReader.GetInt32(idPointColumnId), string.Intern(depPointReader.GetString(identifierPointColumnId)),
                                    sidOrStarType, sidStarType, numEngines, rnavType);
                                departurePoint.AddPart(departurePart);
                                
                                // GetString and GetDouble throw on a database NULL. A NULL in any
                                // of these Point columns therefore stops the whole load through
                                // the catch below.
                                ESIDSTARPoint internalDeparturePoint = new ESIDSTARPoint(new EPoint(depPointReader.GetInt32(pointIdPointColumnId),
                                    depPointReader.GetDouble(latColumnId), depPointReader.GetDouble(lonColumnId),
                                    string.Intern(depPointReader.GetString(firPointColumnId)),
                                    string.Intern(depPointReader.GetString(uirPointColumnId)), string.Intern(depPointReader.GetString(identifierPointColumnId)),
                                    string.Intern(depPointReader.GetString(icaoPointColumnId)), string.Intern(depPointReader.GetString(magneticVariationPointColumnId)),
                                    string.Intern(depPointReader.GetString(frequencyPointColumnId)), string.Intern(depPointReader.GetString(namePointColumnId))),
                                    speedRestriction, altitudeRestriction, vectorHeading, verticalAngle);
                                // The departure point is listed, since it has been added to point,
                                // it no longer needs to be added to departurePoint
                                if (departurePart.Path == null)
                                {
                                    departurePart.Path = new ESIDSTARPath(departurePart, new List<ESIDSTARPoint>() {internalDeparturePoint});
                                }
                                // The part gets the airport's Runways collection as a whole. No
                                // filtering by runway happens here.
                                departurePart.Runway = departureAirport.Runways;
                                // Dictionary.Add throws ArgumentException if a DepPoints Id
                                // appears twice. That exception goes through the catch below and
                                // reaches the caller.
                                departurePoints.Add(depPointReader.GetInt32(idPointColumnId), departurePoint);
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // The full exception is written to the console, and `throw;` rethrows it with its
                // original stack trace. The caller sees the failure and never receives a partial
                // list.
                Console.WriteLine(e.ToString());
                throw;
            }

            // Returns the dictionary's value view. For a table with three matching rows, this
            // yields three ESIDSTAR objects, each holding one part whose path holds one point.
            return departurePoints.Values;
        }

        /// <summary>
        /// Internal method to arrival points for 
        /// </summary>
        /// <param name="destinationAirport">Please enter a arrival airport</param>
        /// <returns>Returns a list where point.ArrPoints is true, returns empty list if arrival airport param is null</returns>
        public IEnumerable<ESIDSTAR> LoadArrPointsList(EAirport destinationAirport)
        {
            // Works like LoadDepPointsList but on the ArrPoints table. Each row yields a
            // SimpleArrival ESIDSTAR whose part is marked STAR with type value 4. A null airport
            // or a missing table gives an empty result.
            Dictionary<int, ESIDSTAR> destinationPoints = new Dictionary<int, ESIDSTAR>();
            if (destinationAirport == null) {
                return destinationPoints.Values;
            }
            
            if (!DoesTableExist("ArrPoints"))
            {
                return destinationPoints.Values;
            }
            string destinationAirportPointIdentifier = destinationAirport.Identifier;
            try
            {
                // Uses the same double join on Point as the departure query. AirportPoint filters
                // by the airport's identifier, and the plain Point supplies the arrival point's
                // columns. Arinc424Identifier is again Point.Identifier under another name.
                string arrPointCommandString = "SELECT [ArrPoints].*, Point.Identifier As Arinc424Identifier, ";
                arrPointCommandString += " Point.Id As PointId, Point.Latitude, Point.Longitude, Point.FIR, Point.UIR, Point.Identifier, Point.ICAO, Point.MagneticVariation, Point.Frequency, Point.Name ";
                arrPointCommandString += " FROM [dbo].[ArrPoints] ";
                arrPointCommandString += " INNER JOIN [dbo].[Airport] ";
                arrPointCommandString += " ON [ArrPoints].[Airport] = [Airport].[Id] ";
                arrPointCommandString += " INNER JOIN [dbo].[Point] AirportPoint ";
                arrPointCommandString += " ON [Airport].[Point] = AirportPoint.[Id] ";
                arrPointCommandString += " INNER JOIN [dbo].[Point] ";
                arrPointCommandString += " ON [ArrPoints].[Point] = Point.[Id] ";
                arrPointCommandString += " WHERE [AirportPoint].[Identifier] = @AirportIdentifier";
                arrPointCommandString += " ORDER BY [ArrPoints].[Id] asc";
                using (SqlConnection arrPointConnection = new SqlConnection(ConnectionString))
                {
                    arrPointConnection.Open();
                    using (SqlCommand arrPointCommand = new SqlCommand(arrPointCommandString, arrPointConnection))
                    {
                        arrPointCommand.Parameters.AddWithValue("@AirportIdentifier", destinationAirportPointIdentifier ?? string.Empty);
                        using (SqlDataReader arrPointReader = arrPointCommand.ExecuteReader())
                        {
                            // Ordinals are looked up once. The "Id" column is the ArrPoints row Id
                            // because the Point Id is renamed PointId.
                            int idPointColumnId = arrPointReader.GetOrdinal("Id");
                            int arinc424IdentifierId = arrPointReader.GetOrdinal("Arinc424Identifier");
                            int pointIdPointColumnId = arrPointReader.GetOrdinal("PointId");
                            int latColumnId = arrPointReader.GetOrdinal("Latitude");
                            int lonColumnId = arrPointReader.GetOrdinal("Longitude");
                            int firPointColumnId = arrPointReader.GetOrdinal("FIR");
                            int uirPointColumnId = arrPointReader.GetOrdinal("UIR");
                            int identifierPointColumnId = arrPointReader.GetOrdinal("Identifier");
                            int icaoPointColumnId = arrPointReader.GetOrdinal("ICAO");
                            int magneticVariationPointColumnId = arrPointReader.GetOrdinal("MagneticVariation");
                            int frequencyPointColumnId = arrPointReader.GetOrdinal("Frequency");
                            int namePointColumnId = arrPointReader.GetOrdinal("Name");
                            // These fixed values apply to every row: STAR kind, type value 4
                            // passed as is, Unknown engines and RNAV, and empty restriction
                            // strings.
                            int sidOrStarType = (int)ESIDSTAR.SIDOrSTAR.STAR;
                            int sidStarType = 4;
                            int numEngines = (int)Enums.ENumberOfEngines.Unknown;
                            int rnavType = (int)ESIDSTAR.RNAVType.Unknown;
                            string speedRestriction = "";
                            string altitudeRestriction = "";
                            string vectorHeading = "";
                            string verticalAngle = "";
                            while (arrPointReader.Read())
                            {
                                // The procedure takes the arrival point's identifier as both its
                                // identifier and, through the alias, its ARINC identifier.
                                ESIDSTAR destinationPoint = new ESIDSTAR(destinationAirport, string.Intern(arrPointReader.GetString(identifierPointColumnId)),
                                    string.Intern(arrPointReader.GetString(arinc424IdentifierId)), (int)ESIDSTAR.SIDSTARType.SimpleArrival);

                                // The part Id is the ArrPoints row Id.
                                ESIDSTARPart arrivalPart = new ESIDSTARPart(arrPointReader.GetInt32(idPointColumnId), string.Intern(arrPointReader.GetString(identifierPointColumnId)), sidOrStarType, sidStarType, numEngines, rnavType);
                                destinationPoint.AddPart(arrivalPart);

                                // A database NULL in any Point column makes GetString or GetDouble
                                // throw, which ends the load through the catch.
                                ESIDSTARPoint internalArrivalPoint = new ESIDSTARPoint(new EPoint(arrPointReader.GetInt32(pointIdPointColumnId), 
                                    arrPointReader.GetDouble(latColumnId), arrPointReader.GetDouble(lonColumnId),
                                    string.Intern(arrPointReader.GetString(firPointColumnId)),
                                    string.Intern(arrPointReader.GetString(uirPointColumnId)), string.Intern(arrPointReader.GetString(identifierPointColumnId)),
                                    string.Intern(arrPointReader.GetString(icaoPointColumnId)), string.Intern(arrPointReader.GetString(magneticVariationPointColumnId)),
                                    string.Intern(arrPointReader.GetString(frequencyPointColumnId)), string.Intern(arrPointReader.GetString(namePointColumnId))),
                                    speedRestriction, altitudeRestriction, vectorHeading, verticalAngle);
                                // The arrival point is listed, since it has been added to point,
                                // it no longer needs to be added to arrivalPoint
                                if (arrivalPart.Path == null)
                                {
                                    // A part without a path gets a new one holding just this
                                    // point.
                                    arrivalPart.Path = new ESIDSTARPath(arrivalPart, new List<ESIDSTARPoint>() {internalArrivalPoint});
                                }
                                else
                                {
                                    // If the part already carries a path, the point is appended to
                                    // it instead of replacing it.
                                    arrivalPart.Path.Points.Add(internalArrivalPoint);
                                }
                                arrivalPart.Runway = destinationAirport.Runways;
                                // A repeated ArrPoints Id makes Dictionary.Add throw, and the
                                // exception propagates through the catch.
                                destinationPoints.Add(arrPointReader.GetInt32(idPointColumnId), destinationPoint);
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // The exception is logged to the console and rethrown unchanged, so no partial
                // result is returned.
                Console.WriteLine(e.ToString());
                throw;
            }

            return destinationPoints.Values;
        }

        /// <summary>
        /// Gets the STARs for a given arrival airport
        /// </summary>
        /// <param name="destinationAirport">Arrival airport</param>
        /// <returns>List of STARs for the given airport</returns>
        public IEnumerable<ESIDSTAR> LoadSTARList(IAirport destinationAirport)
        {
            // Passing STAR selects the non-SID branch of LoadProcedureList. That branch matches
            // SimpleArrival, MultiArrival and Approach, so approaches come back together with
            // STARs.
            return LoadProcedureList(destinationAirport, ESIDSTAR.SIDOrSTAR.STAR);
        }

        /// <summary>
        /// Gets the STAR identifiers for a given arrival airport
        /// </summary>
        /// <param name="destinationAirport">Airport for which to get STAR identifiers</param>
        /// <returns>List of STAR identifiers for the given airport</returns>
        public IEnumerable<string> LoadSTARIdentifierList(EAirport destinationAirport)
        {
            // Returns DISTINCT SIDSTAR identifiers for the same three arrival-side types, without
            // building any procedure objects.
            return LoadProcedureIdentifierList(destinationAirport, ESIDSTAR.SIDOrSTAR.STAR);
        }

        /// <summary>
        /// Returns DISTINCT Arinc424Identifier values for the airport's SimpleArrival, MultiArrival
        /// and Approach procedures. A null airport returns an empty list.
        /// </summary>
        public IEnumerable<string> LoadSTARARINCIdentifierList(EAirport destinationAirport)
        {
            return LoadProcedureARINCIdentifierList(destinationAirport, ESIDSTAR.SIDOrSTAR.STAR);
        }

        /// <summary>
        /// Gets the Approaches for a given arrival airport
        /// </summary>
        /// <param name="destinationAirport">Arrival airport</param>
        /// <returns>List of Approaches for the given airport</returns>
        public IEnumerable<ESIDSTAR> LoadApproachList(IAirport destinationAirport)
        {
            // Loads only Approach-type SIDSTAR rows for one airport, keyed by their database Id,
            // then fills in their parts. A null airport returns an empty collection. No
            // table-existence check is made here.
            Dictionary<int, ESIDSTAR> dictionary = new Dictionary<int, ESIDSTAR>();
            if (destinationAirport == null)
            {
                return dictionary.Values;
            }
            string airportIdentifier = destinationAirport.Identifier;
            try
            {
                string commandString = "SELECT [SIDSTAR].* ";
                commandString += " FROM [dbo].[SIDSTAR] ";
                commandString += " INNER JOIN [dbo].[Airport] ";
                commandString += " ON [SIDSTAR].[Airport] = [Airport].[Id] ";
                commandString += " INNER JOIN [dbo].[Point] ";
                commandString += " ON [Airport].[Point] = [Point].[Id] ";
                // The type filter is the enum's integer written into the text. The airport
                // identifier goes through the @AirportIdentifier parameter.
                commandString += " WHERE [SIDSTAR].[Type] = " + ((int)ESIDSTAR.SIDSTARType.Approach).ToString();
                commandString += " AND [Point].[Identifier] = @AirportIdentifier";
                commandString += " ORDER BY [SIDSTAR].[Id] asc";
                using (SqlConnection connection = new SqlConnection(ConnectionString))
                {
                    connection.Open();

                    using (SqlCommand command = new SqlCommand(commandString, connection))
                    {
                        command.Parameters.AddWithValue("@AirportIdentifier", airportIdentifier ?? string.Empty);
                        using (SqlDataReader reader = command.ExecuteReader())
                        {
                            // The columns come from SIDSTAR.* only, so "Id" and "Identifier"
                            // belong to the procedure row, not to the joined Airport or Point.
                            int idColumnId = reader.GetOrdinal("Id");
                            int identifierColumnId = reader.GetOrdinal("Identifier");
                            int arinc424IdentifierColumnId = reader.GetOrdinal("Arinc424Identifier");
                            int typeColumnId = reader.GetOrdinal("Type");

                            while (reader.Read())
                            {
                                // The ESIDSTAR keeps the database Id and the raw Type integer read
                                // from the row.
                                ESIDSTAR sidOrStar = new ESIDSTAR(reader.GetInt32(idColumnId), destinationAirport,
                                                                 string.Intern(reader.GetString(identifierColumnId)),
                                                                 string.Intern(reader.GetString(arinc424IdentifierColumnId)),
                                                          reader.GetInt32(typeColumnId));
                                // Keying by Id lets LoadSIDSTARPart match parts to procedures. A
                                // duplicate Id throws and is rethrown by the catch.
                                dictionary.Add(sidOrStar.Id, sidOrStar);
                            }
                        }
                    }
                    // This runs after the reader's using block has closed the reader but while the
                    // connection is still open. It receives every approach loaded by this call at
                    // once.
                    LoadSIDSTARPart(dictionary);
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e.ToString());
                throw;
            }
                
            // The result is empty when the airport has no approaches. It holds one entry per
            // SIDSTAR row otherwise.
            return dictionary.Values;
        }

        /// <summary>
        /// Shared loader for SID and STAR lists. It reads the matching SIDSTAR rows for the airport
        /// into a dictionary keyed by Id, then passes that dictionary to LoadSIDSTARPart.
        /// </summary>
        private IEnumerable<ESIDSTAR> LoadProcedureList (IAirport airport, ESIDSTAR.SIDOrSTAR simpleSidOrStarType)
        {
            Dictionary<int, ESIDSTAR> dictionary = new Dictionary<int, ESIDSTAR>();
            if (airport == null)
            {
                return dictionary.Values;
            }
            string airportIdentifier = airport.Identifier;
            try
            {
                string commandString = "SELECT [SIDSTAR].* ";
                commandString += " FROM [dbo].[SIDSTAR] ";
                commandString += " INNER JOIN [dbo].[Airport] ";
                commandString += " ON [SIDSTAR].[Airport] = [Airport].[Id] ";
                commandString += " INNER JOIN [dbo].[Point] ";
                commandString += " ON [Airport].[Point] = [Point].[Id] ";

                // Only the SID value picks the departure types MultiDeparture and SimpleDeparture.
                // Any other value falls to the arrival branch, which also includes Approach.
                if (simpleSidOrStarType == ESIDSTAR.SIDOrSTAR.SID)
                {
                    commandString += " WHERE [SIDSTAR].[Type] In (" + ((int)ESIDSTAR.SIDSTARType.MultiDeparture).ToString() + ", " + ((int)ESIDSTAR.SIDSTARType.SimpleDeparture).ToString() + ") ";
                }
                else
                {
                    commandString += " WHERE [SIDSTAR].[Type] In (" + ((int)ESIDSTAR.SIDSTARType.SimpleArrival).ToString() + ", " + ((int)ESIDSTAR.SIDSTARType.MultiArrival).ToString() +
                                    ", " + ((int)ESIDSTAR.SIDSTARType.Approach).ToString() + ") ";
                }
                commandString += " AND [Point].[Identifier] = @AirportIdentifier";
                commandString += " ORDER BY [SIDSTAR].[Id] asc";
                using (SqlConnection connection = new SqlConnection(ConnectionString))
                {
                    connection.Open();

                    using (SqlCommand command = new SqlCommand(commandString, connection))
                    {
                        command.Parameters.AddWithValue("@AirportIdentifier", airportIdentifier ?? string.Empty);
                        using (SqlDataReader reader = command.ExecuteReader())
                        {
                            // Ordinals are resolved once from the SIDSTAR.* columns before
                            // reading.
                            int idColumnId = reader.GetOrdinal("Id");
                            int identifierColumnId = reader.GetOrdinal("Identifier");
                            int arinc424IdentifierColumnId = reader.GetOrdinal("Arinc424Identifier");
                            int typeColumnId = reader.GetOrdinal("Type");

                            while (reader.Read())
                            {
                                ESIDSTAR sidOrStar = new ESIDSTAR(reader.GetInt32(idColumnId), airport,
                                                                 string.Intern(reader.GetString(identifierColumnId)),
                                                                 string.Intern(reader.GetString(arinc424IdentifierColumnId)),
                                                          reader.GetInt32(typeColumnId));
                                // Rows arrive in ascending Id order. A repeated Id makes Add
                                // throw, and the catch rethrows it.
                                dictionary.Add(sidOrStar.Id, sidOrStar);
                            }
                        }
                    }
                    // Parts are loaded for all collected procedures only after the reader is
                    // disposed.
                    LoadSIDSTARPart(dictionary);
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e.ToString());
                throw;
            }
                
            return dictionary.Values;
        }

        /// <summary>
        /// Returns each SIDSTAR identifier once for the airport and the chosen side. The query has
        /// no ORDER BY, so list order is whatever the server returns. A null airport or no matches
        /// gives an empty list.
        /// </summary>
        private IEnumerable<string> LoadProcedureIdentifierList(EAirport airport, ESIDSTAR.SIDOrSTAR simpleSidOrStarType)
        {
            List<string> identifierList = new List<string>();
            if (airport == null)
            {
                return identifierList;
            }
            string airportIdentifier = airport.Identifier;
            try
            {
                m_Log.Debug("Loading SIDSTAR identifiers for " + airportIdentifier);
                // DISTINCT collapses procedures that share an identifier, so several variants of
                // one procedure yield a single entry.
                string commandString = "SELECT DISTINCT [SIDSTAR].Identifier ";
                commandString += " FROM [dbo].[SIDSTAR] ";
                commandString += " INNER JOIN [dbo].[Airport] ";
                commandString += " ON [SIDSTAR].[Airport] = [Airport].[Id] ";
                commandString += " INNER JOIN [dbo].[Point] ";
                commandString += " ON [Airport].[Point] = [Point].[Id] ";

                if (simpleSidOrStarType == ESIDSTAR.SIDOrSTAR.SID)
                {
                    commandString += " WHERE [SIDSTAR].[Type] In (" + ((int)ESIDSTAR.SIDSTARType.MultiDeparture).ToString() + ", " +
                                                                      ((int)ESIDSTAR.SIDSTARType.SimpleDeparture).ToString() + ") ";
                }
                else
                {
                    commandString += " WHERE [SIDSTAR].[Type] In (" + ((int)ESIDSTAR.SIDSTARType.SimpleArrival).ToString() + ", " + ((int)ESIDSTAR.SIDSTARType.MultiArrival).ToString() +
                                    ", " + ((int)ESIDSTAR.SIDSTARType.Approach).ToString() + ") ";
                }
                // Unlike the object loaders, this query has no ORDER BY clause.
                commandString += " AND [Point].[Identifier] = @AirportIdentifier";
                using (SqlConnection connection = new SqlConnection(ConnectionString))
                {
                    connection.Open();

                    using (SqlCommand command = new SqlCommand(commandString, connection))
                    {
                        command.Parameters.AddWithValue("@AirportIdentifier", airportIdentifier ?? string.Empty);
                        using (SqlDataReader reader = command.ExecuteReader())
                        {
                            int identifierColumnId = reader.GetOrdinal("Identifier");

                            while (reader.Read())
                            {
                                // Interning lets identifiers repeated across airports and calls
                                // share one string instance.
                                identifierList.Add(string.Intern(reader.GetString(identifierColumnId)));
                            }
                        }
                    }
                    m_Log.Debug("Finished loading SIDSTAR identifiers for " + airportIdentifier);
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e.ToString());
                throw;
            }
            
            return identifierList;
        }

        /// <summary>
        /// Same filter as LoadProcedureIdentifierList, but it selects DISTINCT Arinc424Identifier
        /// values. The values are added without interning.
        /// </summary>
        private IEnumerable<string> LoadProcedureARINCIdentifierList(EAirport airport, ESIDSTAR.SIDOrSTAR simpleSidOrStarType)
        {
            List<string> identifierList = new List<string>();
            if (airport == null)
            {
                return identifierList;
            }
            string airportIdentifier = airport.Identifier;
            try
            {
                m_Log.Debug("Loading SIDSTAR identifiers for " + airportIdentifier);
                // DISTINCT applies to the ARINC identifier alone, so two procedures with the same
                // ARINC identifier give one entry.
                string commandString = "SELECT DISTINCT [SIDSTAR].Arinc424Identifier ";
                commandString += " FROM [dbo].[SIDSTAR] ";
                commandString += " INNER JOIN [dbo].[Airport] ";
                commandString += " ON [SIDSTAR].[Airport] = [Airport].[Id] ";
                commandString += " INNER JOIN [dbo].[Point] ";
                commandString += " ON [Airport].[Point] = [Point].[Id] ";

                if (simpleSidOrStarType == ESIDSTAR.SIDOrSTAR.SID)
                {
                    commandString += " WHERE [SIDSTAR].[Type] In (" + ((int)ESIDSTAR.SIDSTARType.MultiDeparture).ToString() + ", " +
                                                                      ((int)ESIDSTAR.SIDSTARType.SimpleDeparture).ToString() + ") ";
                }
                else
                {
                    commandString += " WHERE [SIDSTAR].[Type] In (" + ((int)ESIDSTAR.SIDSTARType.SimpleArrival).ToString() + ", " + ((int)ESIDSTAR.SIDSTARType.MultiArrival).ToString() +
                                    ", " + ((int)ESIDSTAR.SIDSTARType.Approach).ToString() + ") ";
                }
                commandString += " AND [Point].[Identifier] = @AirportIdentifier";
                using (SqlConnection connection = new SqlConnection(ConnectionString))
                {
                    connection.Open();

                    using (SqlCommand command = new SqlCommand(commandString, connection))
                    {
                        command.Parameters.AddWithValue("@AirportIdentifier", airportIdentifier ?? string.Empty);
                        using (SqlDataReader reader = command.ExecuteReader())
                        {
                            int identifierColumnId = reader.GetOrdinal("Arinc424Identifier");

                            while (reader.Read())
                            {
                                // A NULL Arinc424Identifier makes GetString throw, which ends the
                                // load through the catch.
                                identifierList.Add(reader.GetString(identifierColumnId));
                            }
                        }
                    }
                    m_Log.Debug("Finished loading SIDSTAR identifiers for " + airportIdentifier);
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e.ToString());
                throw;
            }

            return identifierList;
        }

        /// <summary>
        /// Gets the SIDs or STARs for all airports
        /// </summary>
        /// <returns>List of SID or STAR identifiers for all airports</returns>
        public Dictionary<string, IEnumerable<string>> LoadProcedureIdentifierListForAllAirports(ESIDSTAR.SIDOrSTAR simpleSidOrStarType)
        {
            // Builds a map from airport point identifier to the distinct identifiers of its SIDs,
            // or of its STARs and approaches. Airports without any matching procedure get no key.
            var procedureList = new Dictionary<string, IEnumerable<string>>();

            try
            {
                m_Log.Debug("Loading SIDSTAR identifiers for all airports");
                // DISTINCT works on the pair (airport identifier, procedure identifier), so each
                // procedure name appears once per airport.
                string commandString = "SELECT DISTINCT [Point].Identifier As AirportIdentifier, [SIDSTAR].Identifier ";
                commandString += " FROM [dbo].[SIDSTAR] ";
                commandString += " INNER JOIN [dbo].[Airport] ";
                commandString += " ON [SIDSTAR].[Airport] = [Airport].[Id] ";
                commandString += " INNER JOIN [dbo].[Point] ";
                commandString += " ON [Airport].[Point] = [Point].[Id] ";

                if (simpleSidOrStarType == ESIDSTAR.SIDOrSTAR.SID)
                {
                    commandString += " WHERE [SIDSTAR].[Type] In (" + ((int)ESIDSTAR.SIDSTARType.MultiDeparture).ToString() + ", " +
                                                                      ((int)ESIDSTAR.SIDSTARType.SimpleDeparture).ToString() + ") ";
                }
                else
                {
                    commandString += " WHERE [SIDSTAR].[Type] In (" + ((int)ESIDSTAR.SIDSTARType.SimpleArrival).ToString() + ", " + ((int)ESIDSTAR.SIDSTARType.MultiArrival).ToString() +
                                    ", " + ((int)ESIDSTAR.SIDSTARType.Approach).ToString() + ") ";
                }
                // The grouping loop below depends on this ordering. All rows of one airport must
                // be consecutive, or a second group would hit Dictionary.Add with a key already
                // present and throw.
                commandString += " ORDER BY [Point].Identifier, [SIDSTAR].Identifier ";
                string currentAirport = string.Empty;
                using (SqlConnection connection = new SqlConnection(ConnectionString))
                {
                    connection.Open();
                    using (SqlCommand command = new SqlCommand(commandString, connection))
                    {
                        using (SqlDataReader reader = command.ExecuteReader())
                        {
                            int airportIdentifierColumnId = reader.GetOrdinal("AirportIdentifier");
                            int identifierColumnId = reader.GetOrdinal("Identifier");
                            // A null list marks that no row has been read yet. The flush after the
                            // loop uses this to skip an empty result.
                            List<string> identifierList = null;

                            while (reader.Read())
                            {
                                // For example, rows (A1, P1), (A1, P2), (B2, P3) start a group at
                                // A1, add P1 and P2, flush A1 → [P1, P2] when B2 appears, then add
                                // P3. The final flush adds B2 → [P3].
                                if (string.IsNullOrEmpty(currentAirport) || reader.GetString(airportIdentifierColumnId) != currentAirport)
                                {
                                    if (identifierList != null)
                                    {
                                        // The list collected so far belongs to the previous
                                        // airport, so it is stored before currentAirport moves on.
                                        procedureList.Add(currentAirport, identifierList);
                                        identifierList = new List<string>();
                                    }
                                    currentAirport = string.Intern(reader.GetString(airportIdentifierColumnId));
                                    identifierList = new List<string>();
                                }
                                // Each row adds its procedure identifier to the current airport's
                                // list. Within an airport the order follows the ORDER BY, so
                                // identifiers are ascending.
                                identifierList.Add(string.Intern(reader.GetString(identifierColumnId)));
                            }
                            // The last group is flushed after the loop. When the query returns no
                            // rows, nothing is added.
                            if (identifierList != null)
                            {
                                procedureList.Add(currentAirport, identifierList);
                            }
                        }
                    }
                    m_Log.Debug("Finished loading SIDSTAR identifiers for all airports");
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e.ToString());
                throw;
            }

            // The dictionary has one key per airport with at least one matching procedure.
            return procedureList;
        }

        /// <summary>
        /// Same grouping as LoadProcedureIdentifierListForAllAirports, but it maps each airport
        /// point identifier to the distinct ARINC identifiers of its procedures for the chosen
        /// side.
        /// </summary>
        public Dictionary<string, IEnumerable<string>> LoadProcedureARINCIdentifierListForAllAirports(ESIDSTAR.SIDOrSTAR simpleSidOrStarType)
        {
            var procedureList = new Dictionary<string, IEnumerable<string>>();

            try
            {
                m_Log.Debug("Loading SIDSTAR ARINC identifiers for all airports");
                string commandString = "SELECT DISTINCT [Point].Identifier As AirportIdentifier, [SIDSTAR].ARINC424Identifier ";
                commandString += " FROM [dbo].[SIDSTAR] ";
                commandString += " INNER JOIN [dbo].[Airport] ";
                commandString += " ON [SIDSTAR].[Airport] = [Airport].[Id] ";
                commandString += " INNER JOIN [dbo].[Point] ";
                commandString += " ON [Airport].[Point] = [Point].[Id] ";

                if (simpleSidOrStarType == ESIDSTAR.SIDOrSTAR.SID)
                {
                    commandString += " WHERE [SIDSTAR].[Type] In (" + ((int)ESIDSTAR.SIDSTARType.MultiDeparture).ToString() + ", " +
                                                                      ((int)ESIDSTAR.SIDSTARType.SimpleDeparture).ToString() + ") ";
                }
                else
                {
                    commandString += " WHERE [SIDSTAR].[Type] In (" + ((int)ESIDSTAR.SIDSTARType.SimpleArrival).ToString() + ", " + ((int)ESIDSTAR.SIDSTARType.MultiArrival).ToString() +
                                    ", " + ((int)ESIDSTAR.SIDSTARType.Approach).ToString() + ") ";
                }
                // Sorting by airport first keeps each airport's rows together for the grouping
                // loop.
                commandString += " ORDER BY [Point].Identifier, [SIDSTAR].ARINC424Identifier ";
                string currentAirport = string.Empty;
                using (SqlConnection connection = new SqlConnection(ConnectionString))
                {
                    connection.Open();
                    using (SqlCommand command = new SqlCommand(commandString, connection))
                    {
                        using (SqlDataReader reader = command.ExecuteReader())
                        {
                            int airportIdentifierColumnId = reader.GetOrdinal("AirportIdentifier");
                            // GetOrdinal tries an exact match before a case-insensitive one, so
                            // this spelling finds the column selected above.
                            int identifierColumnId = reader.GetOrdinal("ARINC424Identifier");
                            List<string> identifierList = null;

                            while (reader.Read())
                            {
                                // For example, rows (A1, X), (A1, Y), (B2, Z) give A1 → [X, Y] and
                                // B2 → [Z]. A1 is stored when B2 first appears, and B2 is stored
                                // after the loop.
                                if (string.IsNullOrEmpty(currentAirport) || reader.GetString(airportIdentifierColumnId) != currentAirport)
                                {
                                    if (identifierList != null)
                                    {
                                        procedureList.Add(currentAirport, identifierList);
                                        identifierList = new List<string>();
                                    }
                                    currentAirport = string.Intern(reader.GetString(airportIdentifierColumnId));
                                    identifierList = new List<string>();
                                }
                                // Here the ARINC identifiers are interned, unlike in
                                // LoadProcedureARINCIdentifierList.
                                identifierList.Add(string.Intern(reader.GetString(identifierColumnId)));
                            }
                            // The last group is flushed after the loop. With no rows, nothing is
                            // added.
                            if (identifierList != null)
                            {
                                procedureList.Add(currentAirport, identifierList);
                            }
                        }
                    }
                    m_Log.Debug("Finished loading SIDSTAR identifiers for all airports");
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e.ToString());
                throw;
            }

            return procedureList;
        }

        /// <summary>
        /// Gets the IDs of the arrival points for all the STARs in the database. The function returns a dictionary with dictionary keys being
        /// the Id of the airport. For each airport, each STAR identifier can be accessed in the dictionary with the STAR identifier as the key.
        /// Each STAR dictionary entry is a list of Ids for the arrival points for that STAR. To get a star arrival point Id, search the dictionary
        /// based on the airport Id, find the STAR in the dictionary, and search the list belonging to the STAR.
        /// </summary>
        /// <returns></returns>
        public Dictionary<int, Dictionary<string, List<int>>> LoadSTARArrivalPointsForAllAirports()
        {
            // Selects only MultiArrival and SimpleArrival rows, so approaches are excluded from
            // this lookup.
            return LoadArrivalPointsForAllAirports(new List<ESIDSTAR.SIDSTARType>
            {
                ESIDSTAR.SIDSTARType.MultiArrival,
                ESIDSTAR.SIDSTARType.SimpleArrival
            });
        }

        /// <summary>
        /// Returns the same airport Id → identifier → point Id lookup as the STAR version,
        /// restricted to Approach-type procedures.
        /// </summary>
        public Dictionary<int, Dictionary<string, List<int>>> LoadApproachArrivalPointsForAllAirports()
        {
            return LoadArrivalPointsForAllAirports(new List<ESIDSTAR.SIDSTARType>
            {
                ESIDSTAR.SIDSTARType.Approach
            });
        }

        /// <summary>
        /// Builds, for the given arrival-side types, a lookup from SIDSTAR airport Id to procedure
        /// identifier to the Ids of the first point of each of its parts. Unlike the
        /// identifier-keyed all-airport methods, the outer key is the numeric Airport column.
        /// </summary>
        private Dictionary<int, Dictionary<string, List<int>>> LoadArrivalPointsForAllAirports(IEnumerable<ESIDSTAR.SIDSTARType> sidStarTypeList)
        {
            // A departure type makes the method throw before any SQL is built. Only arrival-side
            // types reach the query.
            if (sidStarTypeList.Any(t => t == ESIDSTAR.SIDSTARType.MultiDeparture || t == ESIDSTAR.SIDSTARType.SimpleDeparture))
            {
                throw new Exception("Illegal parameter in call. SidStar type must be an arrival type");
            }

            var arrivalPointList = new Dictionary<int, Dictionary<string, List<int>>>();
            m_Log.Debug("Importing arrival points for all airports");
            // It takes sidStarTypeList which contains SIDSTARTypes to list point Ids for.
            // If you only want star points, pass in STAR types, if you only want approaches,
            // pass in APPROACH type, by passing in combined SIMPLE-, MULTI and APPROACH, you
            // get all star and approach points back. 
            string commandText = "SELECT DISTINCT SidStar.Airport As AirportId, SidStar.Identifier As SidStarIdentifier, Point.Id as PointId ";
            // The join chain goes from each procedure through its composite rows to its parts,
            // then through the part path rows to the SIDSTAR points and finally to the Point row
            // whose Id is returned.
            commandText += " FROM SidStar ";
            commandText += " INNER JOIN SIDSTARComposite ON SIDSTAR.Id = SIDSTARComposite.SIDSTAR ";
            commandText += " INNER JOIN SIDSTARPart ON SIDSTARComposite.SIDSTARPart = SIDSTARPart.Id ";
            commandText += " INNER JOIN SIDSTARPartPathComposite ON SIDSTARPart.Id = SIDSTARPartPathComposite.SIDSTARPart ";
            commandText += " INNER JOIN SIDSTARPoint ON SIDSTARPartPathComposite.SIDSTARPoint = SIDSTARPoint.Id ";
            commandText += " INNER JOIN Point ON SIDSTARPoint.Point = Point.Id ";

            // SIDSTARCompositeWithFirstPointOrder holds the order of the first point for each of the STAR parts.
            commandText += " INNER JOIN (SELECT SidStar.Id AS SIDSTARId, SIDSTARPart.Id AS SIDSTARPartId, ";
            // The derived table finds, for every (SIDSTAR, part) pair, the smallest path Order.
            // That is the position of the part's first point.
            commandText += " MIN(SIDSTARPartPathComposite.[Order]) FirstPointOrder ";
            commandText += " FROM SidStar ";
            commandText += " INNER JOIN SIDSTARComposite ON SIDSTAR.Id = SIDSTARComposite.SIDSTAR ";
            commandText += " INNER JOIN SIDSTARPart ON SIDSTARComposite.SIDSTARPart = SIDSTARPart.Id ";
            commandText += " INNER JOIN SIDSTARPartPathComposite ON SIDSTARPart.Id = SIDSTARPartPathComposite.SIDSTARPart ";
            commandText += " GROUP BY SidStar.Id, SIDSTARPart.Id) SIDSTARCompositeWithFirstPointOrder ";
            // Joining on SIDSTAR, part and Order equal to that minimum keeps only the first point
            // of each part. A STAR with three parts therefore contributes up to three point Ids.
            commandText += " ON SidStar.Id = SIDSTARCompositeWithFirstPointOrder.SIDSTARId AND ";
            commandText += " SIDSTARPartPathComposite.SIDSTARPart = SIDSTARCompositeWithFirstPointOrder.SIDSTARPartId AND ";
            commandText += " SIDSTARPartPathComposite.[Order] = SIDSTARCompositeWithFirstPointOrder.FirstPointOrder ";

            // Each requested type adds one "SIDSTAR.Type = n" term, joined by OR inside one
            // parenthesised group. For the STAR call this gives two terms.
            commandText += " WHERE (";
            bool first = true;
            foreach (var sidStarType in sidStarTypeList)
            {
                if (!first)
                {
                    commandText += " OR ";
                }
                commandText += string.Format("SIDSTAR.Type = {0}", (int)sidStarType);
                first = false;
            }
            commandText += ") ";
            // end of command text config

            commandText += " ORDER BY SidStar.Airport, SidStar.Identifier, Point.Id ";

            // The value -1 marks that no airport has been seen yet, so the first row always opens
            // a new airport entry.
            int currentAirportId = -1;
            string currentStarIdentifier = string.Empty;
            using (var sqlConnection = new SqlConnection(ConnectionString))
            {
                using (var sqlCommand = new SqlCommand(commandText, sqlConnection))
                {
                    // The connection is opened only after the command is built. This method has no
                    // catch, so SQL errors reach the caller directly without console output.
                    sqlConnection.Open();
                    using (var reader = sqlCommand.ExecuteReader(CommandBehavior.Default))
                    {
                        int airportIdColumnId = reader.GetOrdinal("AirportId");
                        int starIdentifierColumnId = reader.GetOrdinal("SidStarIdentifier");
                        int pointIdColumnId = reader.GetOrdinal("PointId");
                        while (reader.Read())
                        {
                            var airportId = reader.GetInt32(airportIdColumnId);
                            // Rows are ordered by airport Id first, so a change of Id means the
                            // previous airport is complete. Dictionary.Add would throw if an
                            // airport Id reappeared after another one.
                            if (currentAirportId == -1 || airportId != currentAirportId)
                            {
                                arrivalPointList.Add(airportId, new Dictionary<string, List<int>>());
                                currentAirportId = airportId;
                                // Clearing the current identifier forces the first procedure of
                                // the new airport to get its own list, even if it has the same
                                // name as the last one.
                                currentStarIdentifier = string.Empty;
                            }

                            // Rows come ordered by identifier within each airport, so every
                            // procedure's points arrive together.
                            string starIdentifier = string.Intern(reader.GetString(starIdentifierColumnId));
                            // The current identifier is reset when the airport changes. The
                            // ContainsKey checks below keep a missing entry from throwing.
                            if (string.IsNullOrEmpty(currentStarIdentifier) || starIdentifier != currentStarIdentifier)
                            {
                                // These ContainsKey checks keep a procedure identifier seen a
                                // second time from throwing on Add.
                                if (arrivalPointList.ContainsKey(airportId))
                                {
                                    if (!arrivalPointList[airportId].ContainsKey(starIdentifier))
                                    {
                                        arrivalPointList[airportId].Add(starIdentifier, new List<int>());
                                    }
                                }
                                currentStarIdentifier = starIdentifier;
                            }

                            var pointId = reader.GetInt32(pointIdColumnId);
                            // Points are appended in ascending Point Id order. A procedure name
                            // shared by several SIDSTAR rows at one airport merges all their first
                            // points into one list.
                            if (arrivalPointList.ContainsKey(airportId) && arrivalPointList[airportId].ContainsKey(starIdentifier))
                            {
                                // The same point can come back from different parts or from
                                // same-named procedures, so Contains keeps each Id once. For
                                // example, points 100, 101, 100 store [100, 101].
                                if (!arrivalPointList[airportId][starIdentifier].Contains(pointId))
                                {
                                    arrivalPointList[airportId][starIdentifier].Add(pointId);
                                }
                            }
                        }
                    }
                }
            }

            // For example, rows (7, S1, 100), (7, S1, 101), (7, S2, 100), (9, S1, 200) return {7:
            // {S1: [100, 101], S2: [100]}, 9: {S1: [200]}}.
            return arrivalPointList;
        }

        
    }
}
