/*
 * Reads navigation data from SQL Server through ConnectionString, and every query here opens and
 * disposes its own connection. The import methods replace the reader's collections (RAD
 * flight-level limits, CDR rows grouped by airway, passenger info and restrictive airspaces) by
 * mapping each row, mostly turning NULLs into defaults, and they log and rethrow any failure.
 * Schema probes on sys.tables and sys.columns let the CDR import, the airspace import and the
 * tool-version read cope with a database that lacks a table or column. The DCT segment loaders
 * build a WHERE clause, join both endpoint points and resolve airports through IdToAirport, which
 * must be filled first. The validity dates are fetched once and then cached.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using Microsoft.SqlServer.Types;

using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry;
using SelnoTix.Utility.ASUnits;

namespace SelnoTix.NavigationDatabase.Foundation
{
   public partial class SqlReader
    {
#region Properties

      /// <summary>
      /// Maps airport id to airport when DCT segment rows become edges. It must be filled before
      /// LoadDCTSegments or LoadAirportDCTSegments for edges to carry airports, because a null map
      /// or an absent id leaves that edge's airport null.
      /// </summary>
      public Dictionary<int, EAirway> IdToAirway { get; set; }
      public List<OceanicEdge> OceanicEdges { get; set; }

      /// <summary>
      /// The latest ValidFrom in SystemParameters, fetched on first read and then served from
      /// m_ValidFromDate.
      /// </summary>
      public DateTime ValidFromDate
      {
         get
         {
            // DateTime.MinValue marks the value as not loaded yet, so the query runs only on the
            // first access and later reads return the cached value without touching the database.
            if (m_ValidFromDate == DateTime.MinValue)
            {
               using (var sqlConnection = new SqlConnection(ConnectionString))
               {
                  sqlConnection.Open();
                  // Sorting by ValidFrom descending and taking the top row picks the most recent
                  // start date when the table holds several rows.
                  using (var sqlCommandValid = new SqlCommand("SELECT TOP 1 ValidFrom FROM SystemParameters ORDER BY ValidFrom DESC ", sqlConnection))
                  {
                     // ExecuteScalar returns the first column of the first row, and the direct
                     // cast requires SystemParameters to have at least one row with a non-null
                     // ValidFrom.
                     m_ValidFromDate = (DateTime)sqlCommandValid.ExecuteScalar();
                  }
               }
            }


            return m_ValidFromDate;
         }
      }

      /// <summary>
      /// The version of the tool that produced this database (SystemParameters'
      /// ProductionToolVersion); empty when the database does not record it.
      /// </summary>
      public string GetProductionToolVersion()
      {
         // Both probes run before the query, so a database without the table or the column yields
         // an empty string rather than a SQL error. Each probe opens its own connection.
         if (!DoesTableExist("SystemParameters") || !DoesTableContainColumn("SystemParameters", "ProductionToolVersion"))
         {
            return string.Empty;
         }
         using (var sqlConnection = new SqlConnection(ConnectionString))
         {
            sqlConnection.Open();
            // The version is taken from the row with the latest ValidFrom, which is the same row
            // that ValidFromDate reads.
            using (var sqlCommand = new SqlCommand("SELECT TOP 1 ProductionToolVersion FROM SystemParameters ORDER BY ValidFrom DESC ", sqlConnection))
            {
               // The as-cast turns both a missing row (null) and a NULL column (DBNull) into null,
               // and ?? then maps that to an empty string.
               return sqlCommand.ExecuteScalar() as string ?? string.Empty;
            }
         }
      }

      /// <summary>
      /// The latest ValidTo in SystemParameters, cached in m_ValidToDate with the same
      /// DateTime.MinValue marker for not loaded.
      /// </summary>
      public DateTime ValidToDate
      {
         get
         {
            if (m_ValidToDate == DateTime.MinValue)
            {
               using (var sqlConnection = new SqlConnection(ConnectionString))
               {
                  sqlConnection.Open();
                  // This orders by ValidTo rather than ValidFrom, so with several rows the result
                  // may come from a different row than the one ValidFromDate uses.
                  using (var sqlCommandValid = new SqlCommand("SELECT TOP 1 ValidTo FROM SystemParameters ORDER BY ValidTo DESC ", sqlConnection))
                  {
                     m_ValidToDate = (DateTime)sqlCommandValid.ExecuteScalar();
                  }
               }
            }
            return m_ValidToDate;
         }
      }

#endregion

#region RAD
      /// <summary>
      /// Replaces RADFLLimitElements with every RAD_FLLimits row that has an Id, in reader order.
      /// </summary>
      public void ImportRADFLLimits()
      {
         try
         {
            // The row count only pre-sizes the list so it need not regrow. It does not limit how
            // many rows are read.
            var nbOfRecords = CountRecordsInTable("RAD_FLLimits");
            RADFLLimitElements = new List<ERADFLLimit>(nbOfRecords);

            using (var sqlConnection = new SqlConnection(ConnectionString))
            {
               sqlConnection.Open();

               using (var sqlCommand = new SqlCommand("SELECT Id, Annex, Dep, Dest, FL, Text FROM [dbo].[RAD_FLLimits]", sqlConnection))
               {
                  using (var sqlReader = sqlCommand.ExecuteReader())
                  {
                     // Ordinals are looked up once by name, so the loop reads by index and stays
                     // correct if the column order in the SELECT changes.
                     var iId = sqlReader.GetOrdinal("Id");
                     var iAnnex = sqlReader.GetOrdinal("Annex");
                     var iDep = sqlReader.GetOrdinal("Dep");
                     var iDest = sqlReader.GetOrdinal("Dest");
                     var iFL = sqlReader.GetOrdinal("FL");
                     var iText = sqlReader.GetOrdinal("Text");


                     while (sqlReader.Read())
                     {
                        // Rows without an Id are dropped. Every other NULL text column becomes an
                        // empty string, so consumers never see null in these fields.
                        if (!sqlReader.IsDBNull(iId))
                        {
                           var id = sqlReader.GetInt32(iId);
                           var annex = sqlReader.IsDBNull(iAnnex) ? "" : sqlReader.GetString(iAnnex);
                           var dep = sqlReader.IsDBNull(iDep) ? "" : sqlReader.GetString(iDep);
                           var dest = sqlReader.IsDBNull(iDest) ? "" : sqlReader.GetString(iDest);
                           var fl = sqlReader.IsDBNull(iFL) ? "" : sqlReader.GetString(iFL);
                           var text = sqlReader.IsDBNull(iText) ? "" : sqlReader.GetString(iText);

                           var rADFLLimit = new ERADFLLimit
                           {
                              Id = id,
                              Annex = annex,
                              Dep = dep,
                              Dest = dest,
                              FL = fl,
                              Text = text
                           };
                           RADFLLimitElements.Add(rADFLLimit);

                        }

                     }
                  }
               }
            }

         }
         catch (Exception ex)
         {
            // The exception is written to the console and rethrown unchanged, so callers still see
            // the failure. RADFLLimitElements may by then hold a partly filled list.
            Console.WriteLine(ex.ToString());
            throw;
         }

      }

#endregion
      /// <summary>
      /// Fills CDRDataElements with each CDR row that has an Id, and groups the same objects in
      /// CDRAirways by their Air_Route_Id.
      /// </summary>
      private void ImportCDRData()
      {
         try
         {
            var nbOfRecords = CountRecordsInTable("CDR");
            CDRDataElements = new List<ECDRData>(nbOfRecords);
            // Both collections are recreated, so a second call discards earlier results instead of
            // appending to them.
            CDRAirways = new Dictionary<string, List<ECDRData>>();

            var sqlCdrCommandStringContainingRawPoints = "SELECT Id, Air_Route_Id, From_Point_Id, To_Point_Id, Min, Max, Monday, Tuesday, Wednesday, Thursday, Friday, Saturday, Sunday, CDR_Cat, FromLat, FromLon, ToLat, ToLon, Route, ValidFrom, ValidTo ";
            // FromId and ToId are optional columns. When the table lacks either one, the query
            // selects literal zeros under the same names, so the GetOrdinal calls below find them
            // in both schemas.
            if (DoesCDRTableContainFromToIdColumns())
               sqlCdrCommandStringContainingRawPoints += ", FromId, ToId ";
            else
               sqlCdrCommandStringContainingRawPoints += ", 0 as FromId, 0 as ToId ";
            sqlCdrCommandStringContainingRawPoints += " FROM [dbo].[CDR]";

            using (var sqlConnection = new SqlConnection(ConnectionString))
            {
               sqlConnection.Open();

               using (var sqlCommand = new SqlCommand(sqlCdrCommandStringContainingRawPoints, sqlConnection))
               {
                  using (var sqlReader = sqlCommand.ExecuteReader())
                  {
                     var iId = sqlReader.GetOrdinal("Id");
                     var iAirwayId = sqlReader.GetOrdinal("Air_Route_Id");
                     var iFromPoint = sqlReader.GetOrdinal("From_Point_Id");
                     var iToPoint = sqlReader.GetOrdinal("To_Point_Id");
                     var iMinFl = sqlReader.GetOrdinal("Min");
                     var iMaxFl = sqlReader.GetOrdinal("Max");
                     var iMonday = sqlReader.GetOrdinal("Monday");
                     var iTuesday = sqlReader.GetOrdinal("Tuesday");
                     var iWednesday = sqlReader.GetOrdinal("Wednesday");
                     var iThursday = sqlReader.GetOrdinal("Thursday");
                     var iFriday = sqlReader.GetOrdinal("Friday");
                     var iSaturday = sqlReader.GetOrdinal("Saturday");
                     var iSunday = sqlReader.GetOrdinal("Sunday");
                     var iCDRCategory = sqlReader.GetOrdinal("CDR_Cat");
                     var iFromLat = sqlReader.GetOrdinal("FromLat");
                     var iFromLon = sqlReader.GetOrdinal("FromLon");
                     var iToLat = sqlReader.GetOrdinal("ToLat");
                     var iToLon = sqlReader.GetOrdinal("ToLon");
                     var iRoute = sqlReader.GetOrdinal("Route");
                     var iValidFrom = sqlReader.GetOrdinal("ValidFrom");
                     var iValidTo = sqlReader.GetOrdinal("ValidTo");
                     var iFromId = sqlReader.GetOrdinal("FromId");
                     var iToId = sqlReader.GetOrdinal("ToId");

                     while (sqlReader.Read())
                     {
                        if (!sqlReader.IsDBNull(iId))
                        {
                           var id = sqlReader.GetInt32(iId);
                           var airwayId = (sqlReader.IsDBNull(iAirwayId) ? "" : sqlReader.GetString(iAirwayId));
                           var fromPoint = (sqlReader.IsDBNull(iFromPoint) ? "" : sqlReader.GetString(iFromPoint));
                           var toPoint = (sqlReader.IsDBNull(iToPoint) ? "" : sqlReader.GetString(iToPoint));
                           // A missing bound falls back to the widest range: minimum FL 0 and
                           // maximum FL 999.
                           var minFl = (sqlReader.IsDBNull(iMinFl) ? 0 : sqlReader.GetInt32(iMinFl));
                           var maxFl = (sqlReader.IsDBNull(iMaxFl) ? 999 : sqlReader.GetInt32(iMaxFl));
                           var monday = (sqlReader.IsDBNull(iMonday) ? "" : sqlReader.GetString(iMonday));
                           var tuesday = (sqlReader.IsDBNull(iTuesday) ? "" : sqlReader.GetString(iTuesday));
                           var wednesday = (sqlReader.IsDBNull(iWednesday) ? "" : sqlReader.GetString(iWednesday));
                           var thursday = (sqlReader.IsDBNull(iThursday) ? "" : sqlReader.GetString(iThursday));
                           var friday = (sqlReader.IsDBNull(iFriday) ? "" : sqlReader.GetString(iFriday));
                           var saturday = (sqlReader.IsDBNull(iSaturday) ? "" : sqlReader.GetString(iSaturday));
                           var sunday = (sqlReader.IsDBNull(iSunday) ? "" : sqlReader.GetString(iSunday));
                           var cdrCategory = (sqlReader.IsDBNull(iCDRCategory) ? "" : sqlReader.GetString(iCDRCategory));

                           // Coordinates stay raw stored integers here, and NULL becomes 0.
                           var fromLat = (sqlReader.IsDBNull(iFromLat) ? 0 : sqlReader.GetInt32(iFromLat));
                           var fromLon = (sqlReader.IsDBNull(iFromLon) ? 0 : sqlReader.GetInt32(iFromLon));
                           var toLat = (sqlReader.IsDBNull(iToLat) ? 0 : sqlReader.GetInt32(iToLat));
                           var toLon = (sqlReader.IsDBNull(iToLon) ? 0 : sqlReader.GetInt32(iToLon));
                           var route = (sqlReader.IsDBNull(iRoute) ? "" : sqlReader.GetString(iRoute));
                           // A missing ValidFrom becomes DateTime.MinValue and a missing ValidTo
                           // becomes DateTime.MaxValue, so an undated row spans every date.
                           var validFrom = (sqlReader.IsDBNull(iValidFrom) ? DateTime.MinValue : sqlReader.GetDateTime(iValidFrom));
                           var validTo = (sqlReader.IsDBNull(iValidTo) ? DateTime.MaxValue : sqlReader.GetDateTime(iValidTo));
                           var fromId = (sqlReader.IsDBNull(iFromId) ? 0 : sqlReader.GetInt32(iFromId));
                           var toId = (sqlReader.IsDBNull(iToId) ? 0 : sqlReader.GetInt32(iToId));
                           var cdrElement = new ECDRData
                           {
                              Id = id,
                              AirwayId = airwayId,
                              FromPoint = fromPoint,
                              ToPoint = toPoint,
                              MinFl = minFl,
                              MaxFl = maxFl,
                              Monday = monday,
                              Tuesday = tuesday,
                              Wednesday = wednesday,
                              Thursday = thursday,
                              Friday = friday,
                              Saturday = saturday,
                              Sunday = sunday,
                              CDRCategory = cdrCategory,
                              FromLat = fromLat,
                              FromLon = fromLon,
                              ToLat = toLat,
                              ToLon = toLon,
                              Route = route,
                              ValidFrom = validFrom,
                              ValidTo = validTo,
                              FromId = fromId,
                              ToId = toId
                           };
                           CDRDataElements.Add(cdrElement);

                           // Rows with a NULL Air_Route_Id are grouped under the empty-string key.
                           // The lists hold the same ECDRData instances as CDRDataElements, so a
                           // change made through one view shows in the other.
                           if (CDRAirways.ContainsKey(airwayId))
                              CDRAirways[airwayId].Add(cdrElement);
                           else
                              CDRAirways.Add(airwayId, new List<ECDRData>() { cdrElement });

                        }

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

      #region PaxInfo
           /// <summary>
           /// Replaces PaxInfoElements with every PaxInfo row. The capacity of 1000 is only a size
           /// hint.
           /// </summary>
           private void ImportPAXInfo()
      {
         try
         {
            PaxInfoElements = new List<EPaxInfoData>(1000);

            using (var sqlConnection = new SqlConnection(ConnectionString))
            {
               sqlConnection.Open();

               // SELECT * is used, but columns are found by name through GetOrdinal, so extra
               // columns are ignored and a missing one throws at its GetOrdinal call.
               using (var sqlCommand = new SqlCommand("SELECT * FROM [dbo].[PaxInfo]", sqlConnection))
               {
                  using (var sqlReader = sqlCommand.ExecuteReader())
                  {
                     var iId = sqlReader.GetOrdinal("Id");
                     var iType = sqlReader.GetOrdinal("Type");
                     var iText1 = sqlReader.GetOrdinal("Text1");
                     var iText2 = sqlReader.GetOrdinal("Text2");
                     var iLat = sqlReader.GetOrdinal("Lat");
                     var iLon = sqlReader.GetOrdinal("Lon");

                     while (sqlReader.Read())
                     {
                        // No column is checked for NULL, so a NULL anywhere makes the typed getter
                        // throw, and the catch below logs and rethrows. Lat and Lon are stored as
                        // scaled integers and are divided by PositionFactor to give double values.
                        var ePaxInfoData = new EPaxInfoData
                        {
                           Id = sqlReader.GetInt32(iId),
                           Type = sqlReader.GetString(iType),
                           Text1 = sqlReader.GetString(iText1),
                           Text2 = sqlReader.GetString(iText2),
                           Lat = (double)sqlReader.GetInt32(iLat) / PositionFactor,
                           Lon = (double)sqlReader.GetInt32(iLon) / PositionFactor

                        };
                        PaxInfoElements.Add(ePaxInfoData);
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
#endregion PaxInfo

      /// <summary>
      /// Fills RestrictiveAirspaces, keyed by Id, from the RestrictiveAirspace table, with three
      /// geography shapes per airspace: normal, smaller and buffered.
      /// </summary>
      private void ImportRestrictiveAirspaces()
      {
         try
         {
            // On a database without the table the method returns before creating the dictionary,
            // so RestrictiveAirspaces keeps whatever value it had.
            if (!DoesTableExist("RestrictiveAirspace"))
               return;

            // The capacity of 20000 only pre-sizes the dictionary.
            RestrictiveAirspaces = new Dictionary<int, ERestrictedAirspace>(20000);

            using (var sqlConnection = new SqlConnection(ConnectionString))
            {
               sqlConnection.Open();

               using (var sqlCommand = new SqlCommand())
               {
                  sqlCommand.Connection = sqlConnection;

                  sqlCommand.CommandText = "SELECT [Id], [Name], [ICAOCode], [AirspaceIdentifier],  [AirspaceType], [AirspaceAddress], [UpperLimitFl], [LowerLimitFl], [SQLGeography], [SmallerSQLGeography], [BufferedSQLGeography] ";
                  sqlCommand.CommandText += " FROM [dbo].[RestrictiveAirspace] ";

                  using (var sqlReader = sqlCommand.ExecuteReader())
                  {
                     var iId = sqlReader.GetOrdinal("Id");
                     var iICAOCode = sqlReader.GetOrdinal("ICAOCode");
                     var iName = sqlReader.GetOrdinal("Name");
                     var iAirspaceIdentifier = sqlReader.GetOrdinal("AirspaceIdentifier");
                     var iUpperLimitFl = sqlReader.GetOrdinal("UpperLimitFl");
                     var iLowerLimitFl = sqlReader.GetOrdinal("LowerLimitFl");
                     var iAirspaceAddress = sqlReader.GetOrdinal("AirspaceAddress");
                     var iAirspaceType = sqlReader.GetOrdinal("AirspaceType");
                     var iGeography = sqlReader.GetOrdinal("SQLGeography");
                     var iSmallerGeography = sqlReader.GetOrdinal("SmallerSQLGeography");
                     var iBufferedGeograhy = sqlReader.GetOrdinal("BufferedSQLGeography");

                     while (sqlReader.Read())
                     {

                        if (!sqlReader.IsDBNull(iId))
                        {
                           int id = sqlReader.GetInt32(iId);
                           var name = sqlReader.IsDBNull(iName) ? "" : sqlReader.GetString(iName);
                           var icaoCode = sqlReader.IsDBNull(iICAOCode) ? "" : sqlReader.GetString(iICAOCode);
                           var airspaceIdentifier = sqlReader.IsDBNull(iAirspaceIdentifier) ? "" : sqlReader.GetString(iAirspaceIdentifier);
                           // When NULL, the type becomes 0 and the limits become FL 000 and FL
                           // 999, which gives the airspace the full vertical range.
                           var airspaceType = sqlReader.IsDBNull(iAirspaceType) ? 0 : sqlReader.GetInt32(iAirspaceType);
                           var airspaceAddress = sqlReader.IsDBNull(iAirspaceAddress) ? "" : sqlReader.GetString(iAirspaceAddress);
                           var upperLimitFl = sqlReader.IsDBNull(iUpperLimitFl) ? 999 : sqlReader.GetInt32(iUpperLimitFl);
                           var lowerLimitFl = sqlReader.IsDBNull(iLowerLimitFl) ? 000 : sqlReader.GetInt32(iLowerLimitFl);
                           // The spatial columns are read as SqlGeography from
                           // Microsoft.SqlServer.Types and cast directly, without a NULL check.
                           var sqlGeography = (SqlGeography)sqlReader.GetValue(iGeography);
                           var smallerSqlGeography = (SqlGeography)sqlReader.GetValue(iSmallerGeography);
                           var bufferedSqlGeography = (SqlGeography)sqlReader.GetValue(iBufferedGeograhy);
                           // The integer type is cast to RestrictedAirspaceType without a range
                           // check, so an unlisted number becomes an enum value with no named
                           // member.
                           var restrictedAirspace = new ERestrictedAirspace(id, icaoCode, airspaceIdentifier, name, upperLimitFl, lowerLimitFl, airspaceAddress, (RestrictedAirspaceType)airspaceType, sqlGeography, smallerSqlGeography, bufferedSqlGeography);
                           // Dictionary.Add throws on a duplicate Id, which ends the import
                           // through the catch below.
                           RestrictiveAirspaces.Add(id, restrictedAirspace);
                        }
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
      /// True only when both optional columns exist. ImportCDRData uses this to choose its SELECT
      /// list.
      /// </summary>
      private bool DoesCDRTableContainFromToIdColumns()
      {
         return DoesTableContainColumn("CDR", "FromId") && DoesTableContainColumn("CDR", "ToId");
      }

      /// <summary>
      /// Asks the catalog views sys.tables and sys.columns whether the named table has the named
      /// column. The IF/ELSE makes the batch return exactly one row holding 1 or 0.
      /// </summary>
      private bool DoesTableContainColumn(string tableName, string columnName)
      {
         bool retValue = false;

         var sqlText = "IF Exists(SELECT * FROM sys.tables t INNER JOIN sys.columns c on t.object_id = c.object_id WHERE t.name = @tableName AND c.name = @columnName) ";
         sqlText += " BEGIN SELECT 1 As Result END ELSE BEGIN SELECT 0 As Result END ";

         using (var sqlConnection = new SqlConnection(ConnectionString))
         {
            sqlConnection.Open();

            using (var sqlCommand = new SqlCommand(sqlText, sqlConnection))
            {
               // Names are passed as parameters. A null name becomes DBNull, and because a
               // comparison with NULL never matches, the result is then false.
               sqlCommand.Parameters.AddWithValue("@tableName", (object)tableName ?? DBNull.Value);
               sqlCommand.Parameters.AddWithValue("@columnName", (object)columnName ?? DBNull.Value);
               // The literal 1 or 0 comes back as an int, so the direct cast holds.
               retValue = (int)sqlCommand.ExecuteScalar() == 1;
            }
         }

         return retValue;
      }

      /// <summary>
      /// Same pattern as DoesTableContainColumn but checks only sys.tables, so a table with that
      /// name in any schema counts as present.
      /// </summary>
      private bool DoesTableExist(string tableName)
      {
         bool retValue = false;

         var sqlText = "IF Exists(SELECT * FROM sys.tables t WHERE t.name = @tableName) ";
         sqlText += " BEGIN SELECT 1 As Result END ELSE BEGIN SELECT 0 As Result END ";

         using (var sqlConnection = new SqlConnection(ConnectionString))
         {
            sqlConnection.Open();

            using (var sqlCommand = new SqlCommand(sqlText, sqlConnection))
            {
               sqlCommand.Parameters.AddWithValue("@tableName", (object)tableName ?? DBNull.Value);
               retValue = (int)sqlCommand.ExecuteScalar() == 1;
            }
         }

         return retValue;
      }



      /// <summary>
      /// Parses a fixed-layout code: a hemisphere letter at index 0, two latitude digits at 1–2, a
      /// hemisphere letter at 3 and three longitude digits at 4–6. For example, "N45E010" gives
      /// latitude 45 and longitude 10, while "S45W010" gives -45 and -10. Only whole numbers are
      /// read. A letter other than the expected pair leaves that field as the new LatLon set it.
      /// </summary>
      protected LatLon DecodePosition(string position)
      {
         var latLon = new LatLon();
         if (position[0] == 'N')
         {
            latLon.latitude = Convert.ToInt32(position.Substring(1, 2));
         }
         else if (position[0] == 'S')
         {
            latLon.latitude = -Convert.ToInt32(position.Substring(1, 2));
         }

         if (position[3] == 'E')
         {
            latLon.longitude = Convert.ToInt32(position.Substring(4, 3));
         }
         else if (position[3] == 'W')
         {
            latLon.longitude = -Convert.ToInt32(position.Substring(4, 3));
         }

         return latLon;
      }

      #region DCT Segments
      #region LoadDCTSegments
      /// <summary>
      /// Loads segments of one type that allow the given flight level. For type 2 at level 350 the
      /// clause is "WHERE [DCTSegments].Type = 2 AND [DCTSegments].MinFlightLevel &lt;= 350 AND
      /// [DCTSegments].MaxFlightLevel &gt;= 350".
      /// </summary>
      public IEnumerable<DCTEdge> LoadDCTSegments(DCTSegmentType dctEdgeType, int flightlevel)
      {
         var sqlCriteriaDCTSegment = GetDCTSegmentsTypeCriteria(dctEdgeType);
         var sqlCriteriaFlightlevel = GetDCTSegmentsFlightlevelCriteria(flightlevel);

         return LoadDCTSegmentsWithCriteria(string.Format("WHERE {0} AND {1}", sqlCriteriaDCTSegment, sqlCriteriaFlightlevel));
      }

      /// <summary>
      /// Adds the airport filter as a third ANDed criterion, so only segments that touch the given
      /// airports are returned.
      /// </summary>
      public IEnumerable<DCTEdge> LoadAirportDCTSegments(DCTSegmentType dctEdgeType, int flightlevel, string departureAirportIdentifier, string destinationAirportIdentifier)
      {
         var sqlCriteriaDCTSegment = GetDCTSegmentsTypeCriteria(dctEdgeType);
         var sqlCriteriaFlightlevel = GetDCTSegmentsFlightlevelCriteria(flightlevel);
         var sqlCriteriaFromToAirport = GetDCTSegmentsFromToAirportCriteria(departureAirportIdentifier, destinationAirportIdentifier);

         return LoadDCTSegmentsWithCriteria(string.Format("WHERE {0} AND {1} AND {2}", sqlCriteriaDCTSegment, sqlCriteriaFlightlevel, sqlCriteriaFromToAirport));
      }

      /// <summary>
      /// Both bounds are inclusive, so a segment with MinFlightLevel 200 and MaxFlightLevel 350
      /// matches every level from 200 to 350.
      /// </summary>
      private string GetDCTSegmentsFlightlevelCriteria(int flightlevel)
      {
         var sql = " [DCTSegments].MinFlightLevel <= " + flightlevel;
         sql += " AND [DCTSegments].MaxFlightLevel >= " + flightlevel + " ";

         return sql;
      }

      /// <summary>
      /// The type is matched by its numeric TypeId, which is what the Type column stores.
      /// </summary>
      private string GetDCTSegmentsTypeCriteria(DCTSegmentType dctEdgeType)
      {
         return " [DCTSegments].Type = " + dctEdgeType.TypeId + " ";
      }

      /// <summary>
      /// Builds a parenthesised OR: a segment qualifies if it starts at the departure airport or
      /// ends at the destination airport. Each airport id comes from a subquery on its Point
      /// identifier, and single quotes are doubled so the identifier stays inside the SQL string
      /// literal. A null or empty identifier drops its half of the OR.
      /// </summary>
      private string GetDCTSegmentsFromToAirportCriteria(string departureAirportIdentifier, string destinationAirportIdentifier)
      {
         var sql = " ( ";
         if (!string.IsNullOrEmpty(departureAirportIdentifier))
         {
            sql = sql + @" DCTSegments.FromAirport = (SELECT Airport.Id FROM Airport Inner Join Point On Airport.Point = Point.Id WHERE Point.Identifier = '" + departureAirportIdentifier.Replace("'", "''") + @"') ";
         }

         if (!string.IsNullOrEmpty(departureAirportIdentifier) && !string.IsNullOrEmpty(destinationAirportIdentifier))
         {
            sql += " OR ";
         }

         if (!string.IsNullOrEmpty(destinationAirportIdentifier))
         {
            sql = sql + @" DCTSegments.ToAirport = (SELECT Airport.Id FROM Airport Inner Join Point On Airport.Point = Point.Id WHERE Point.Identifier = '" + destinationAirportIdentifier.Replace("'", "''") + @"') ";
         }

         sql += " ) ";

         return sql;
      }

      /// <summary>
      /// Runs the joined segment query with the given WHERE clause and maps each row to a DCTEdge
      /// carrying both endpoint points, the flight-level bounds, the segment type and any resolved
      /// airports.
      /// </summary>
      private IEnumerable<DCTEdge> LoadDCTSegmentsWithCriteria(string sqlCriteria)
      {
         var startTime = DateTime.UtcNow;

         // Types are loaded first and keyed by TypeId so each row's Type number maps to its
         // object. ToDictionary throws on a duplicate TypeId, and a row whose Type is absent makes
         // the indexer below throw KeyNotFoundException.
         var dctSegmentTypeList = LoadAllDctSegmentTypes();
         Dictionary<int, DCTSegmentType> dictionaryDctSegmentType = dctSegmentTypeList.ToDictionary(t => t.TypeId, t => t);
         List<DCTEdge> dctEdges;

         try
         {

            // The Point table is joined twice under the aliases FromPoint and ToPoint, and each
            // point column is renamed with that prefix so the two copies have distinct names for
            // GetOrdinal.
            var sqlCommandSegments = "SELECT [DCTSegments].*, ";
            sqlCommandSegments += " FromPoint.Id AS FromPointId, FromPoint.Latitude AS FromPointLatitude, FromPoint.Longitude AS FromPointLongitude, FromPoint.FIR AS FromPointFIR, FromPoint.UIR AS FromPointUIR, FromPoint.Identifier AS FromPointIdentifier, FromPoint.ICAO AS FromPointICAO, FromPoint.MagneticVariation AS FromPointMagneticVariation, FromPoint.Frequency AS FromPointFrequency, FromPoint.Name AS FromPointName, ";
            sqlCommandSegments += " ToPoint.Id AS ToPointId, ToPoint.Latitude AS ToPointLatitude, ToPoint.Longitude AS ToPointLongitude, ToPoint.FIR AS ToPointFIR, ToPoint.UIR AS ToPointUIR, ToPoint.Identifier AS ToPointIdentifier, ToPoint.ICAO AS ToPointICAO, ToPoint.MagneticVariation AS ToPointMagneticVariation, ToPoint.Frequency AS ToPointFrequency, ToPoint.Name AS ToPointName ";
            sqlCommandSegments += " FROM [dbo].[DCTSegments] ";
            sqlCommandSegments += " INNER JOIN [dbo].[Point] FromPoint ON [DCTSegments].[From] = FromPoint.Id  ";
            sqlCommandSegments += " INNER JOIN [dbo].[Point] ToPoint ON [DCTSegments].[To] = ToPoint.Id ";
            sqlCommandSegments += sqlCriteria;

            dctEdges = new List<DCTEdge>();


            // The connect timeout is raised to at least 30 seconds and is reused below as
            // CommandTimeout. A configured 15 gives 30 for both, and 60 stays 60.
            var connectionStringBuilder = new SqlConnectionStringBuilder(ConnectionString);
            if(connectionStringBuilder.ConnectTimeout <= 30)
            {
               connectionStringBuilder.ConnectTimeout = 30;
            }
            using (var sqlConnection = new SqlConnection(connectionStringBuilder.ConnectionString))
            {
               sqlConnection.Open();

               using (var sqlCommand = new SqlCommand(sqlCommandSegments, sqlConnection))
               {
                  sqlCommand.CommandTimeout = sqlConnection.ConnectionTimeout;
                  using (var sqlReader = sqlCommand.ExecuteReader())
                  {
                     var iDctSegmentType = sqlReader.GetOrdinal("Type");
                     var iDctSegmentFromAirport = sqlReader.GetOrdinal("FromAirport");
                     var iDctSegmentToAirport = sqlReader.GetOrdinal("ToAirport");
                     var iDctSegmentMinFlightLevel = sqlReader.GetOrdinal("MinFlightLevel");
                     var iDctSegmentMaxFlightLevel = sqlReader.GetOrdinal("MaxFlightLevel");

                     var iPointFromId = sqlReader.GetOrdinal("FromPointId");
                     var iPointFromLatitude = sqlReader.GetOrdinal("FromPointLatitude");
                     var iPointFromLongitude = sqlReader.GetOrdinal("FromPointLongitude");
                     var iPointFromFIR = sqlReader.GetOrdinal("FromPointFIR");
                     var iPointFromUIR = sqlReader.GetOrdinal("FromPointUIR");
                     var iPointFromIdentifier = sqlReader.GetOrdinal("FromPointIdentifier");
                     var iPointFromICAO = sqlReader.GetOrdinal("FromPointICAO");
                     var iPointFromMagneticVariation = sqlReader.GetOrdinal("FromPointMagneticVariation");
                     var iPointFromFrequency = sqlReader.GetOrdinal("FromPointFrequency");
                     var iPointFromName = sqlReader.GetOrdinal("FromPointName");

                     var iPointToId = sqlReader.GetOrdinal("ToPointId");
                     var iPointToLatitude = sqlReader.GetOrdinal("ToPointLatitude");
                     var iPointToLongitude = sqlReader.GetOrdinal("ToPointLongitude");
                     var iPointToFIR = sqlReader.GetOrdinal("ToPointFIR");
                     var iPointToUIR = sqlReader.GetOrdinal("ToPointUIR");
                     var iPointToIdentifier = sqlReader.GetOrdinal("ToPointIdentifier");
                     var iPointToICAO = sqlReader.GetOrdinal("ToPointICAO");
                     var iPointToMagneticVariation = sqlReader.GetOrdinal("ToPointMagneticVariation");
                     var iPointToFrequency = sqlReader.GetOrdinal("ToPointFrequency");
                     var iPointToName = sqlReader.GetOrdinal("ToPointName");

                     while (sqlReader.Read())
                     {
                        // Point strings are interned, so the many rows naming the same FIR, UIR or
                        // identifier share one string instance instead of holding one copy per
                        // row. These columns are read without NULL checks.
                        var fromPoint = new EPoint(
                               sqlReader.GetInt32(iPointFromId),
                               sqlReader.GetDouble(iPointFromLatitude),
                               sqlReader.GetDouble(iPointFromLongitude),
                               string.Intern(sqlReader.GetString(iPointFromFIR)),
                               string.Intern(sqlReader.GetString(iPointFromUIR)),
                               string.Intern(sqlReader.GetString(iPointFromIdentifier)),
                               string.Intern(sqlReader.GetString(iPointFromICAO)),
                               string.Intern(sqlReader.GetString(iPointFromMagneticVariation)),
                               string.Intern(sqlReader.GetString(iPointFromFrequency)),
                               string.Intern(sqlReader.GetString(iPointFromName)));

                        var toPoint = new EPoint(
                               sqlReader.GetInt32(iPointToId),
                               sqlReader.GetDouble(iPointToLatitude),
                               sqlReader.GetDouble(iPointToLongitude),
                               string.Intern(sqlReader.GetString(iPointToFIR)),
                               string.Intern(sqlReader.GetString(iPointToUIR)),
                               string.Intern(sqlReader.GetString(iPointToIdentifier)),
                               string.Intern(sqlReader.GetString(iPointToICAO)),
                               string.Intern(sqlReader.GetString(iPointToMagneticVariation)),
                               string.Intern(sqlReader.GetString(iPointToFrequency)),
                               string.Intern(sqlReader.GetString(iPointToName)));

                        var dctSegmentType = sqlReader.GetInt32(iDctSegmentType);
                        var dctSegmentFromAirport = sqlReader.GetInt32(iDctSegmentFromAirport);
                        EAirport fromAirport = null;
                        // An airport id of 0 or below, a null IdToAirport, or an id not in the map
                        // each leave the airport null.
                        if (dctSegmentFromAirport > 0 && IdToAirport != null && IdToAirport.ContainsKey(dctSegmentFromAirport))
                        {
                           fromAirport = IdToAirport[dctSegmentFromAirport];
                        }
                        var dctSegmentToAirport = sqlReader.GetInt32(iDctSegmentToAirport);
                        EAirport toAirport = null;
                        if (dctSegmentToAirport > 0 && IdToAirport != null && IdToAirport.ContainsKey(dctSegmentToAirport))
                        {
                           toAirport = IdToAirport[dctSegmentToAirport];
                        }
                        var dctSegmentTypeClass = dictionaryDctSegmentType[dctSegmentType];
                        var dctEdge = new DCTEdge(
                                                 fromPoint,
                                                 toPoint,
                                                 sqlReader.GetInt32(iDctSegmentMinFlightLevel),
                                                 sqlReader.GetInt32(iDctSegmentMaxFlightLevel),
                                                 dctSegmentTypeClass, fromAirport, toAirport);
                        dctEdges.Add(dctEdge);

                     }
                  }
               }

            }

            var endTime = DateTime.UtcNow;
            // Logs at debug level the elapsed wall-clock time, measured from before the type load
            // to the end of reading.
            m_Log.DebugFormat("Time spent on loading DCT Segments with criteria: {0} seconds", endTime.Subtract(startTime).TotalSeconds);

         }
         catch (Exception ex)
         {
            Console.WriteLine(ex.ToString());
            throw;
         }
         return dctEdges;
      }
      #endregion

      #endregion

      #region SID / STAR / APPROACH

      /// <summary>
      /// Concatenates SIDs, STARs, departure points, arrival points and approaches for one airport,
      /// in that order.
      /// </summary>
      public IEnumerable<ESIDSTAR> LoadAllProcedures(EAirport airport)
      {
         var allList = new List<ESIDSTAR>(LoadSIDList(airport));
         allList.AddRange(LoadSTARList(airport));
         allList.AddRange(LoadDepPointsList(airport));
         allList.AddRange(LoadArrPointsList(airport));
         allList.AddRange(LoadApproachList(airport));

         return allList;
      }

      /// <summary>
      /// The SID methods delegate to the shared procedure loaders and pass the SID selector, so the
      /// shared loaders hold all the query logic.
      /// </summary>
      public IEnumerable<ESIDSTAR> LoadSIDList(IAirport departureAirport)
      {
         return LoadProcedureList(departureAirport, ESIDSTAR.SIDOrSTAR.SID);
      }
      public IEnumerable<string> LoadSIDIdentifierList(EAirport departureAirport)
      {
         return LoadProcedureIdentifierList(departureAirport, ESIDSTAR.SIDOrSTAR.SID);
      }
      public IEnumerable<string> LoadSIDARINCIdentifierList(EAirport departureAirport)
      {
         return LoadProcedureARINCIdentifierList(departureAirport, ESIDSTAR.SIDOrSTAR.SID);
      }

      #endregion
   }
}
