using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;
using System.Data.SqlTypes;
using Microsoft.SqlServer.Types;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.NavigationDatabase.Foundation
{
    public partial class SqlReader
    {
        #region Airway

        private void ImportAirwaySegments()
        {
            try
            {
                //Get the number of records in the table
                int records = CountRecordsInTable("AirwaySegment");
                // The list is sized to the table's row count up front, which avoids regrowing it
                // while reading. The inner joins can drop segments whose end points are missing.
                AirwaySegments = new List<EAirwaySegment>(records);

                string selectAirwaySegmentQuery = "SELECT AirwaySegment.*, ", 
                       fieldList = " FromPoint.Id AS FromPointId, FromPoint.Latitude AS FromPointLatitude, FromPoint.Longitude AS FromPointLongitude, FromPoint.FIR AS FromPointFIR, FromPoint.UIR AS FromPointUIR, FromPoint.Identifier AS FromPointIdentifier, FromPoint.ICAO AS FromPointICAO, FromPoint.MagneticVariation AS FromPointMagneticVariation, FromPoint.Frequency AS FromPointFrequency, FromPoint.Name AS FromPointName, " +
                                   "ToPoint.Id AS ToPointId, ToPoint.Latitude AS ToPointLatitude, ToPoint.Longitude AS ToPointLongitude, ToPoint.FIR AS ToPointFIR, ToPoint.UIR AS ToPointUIR, ToPoint.Identifier AS ToPointIdentifier, ToPoint.ICAO AS ToPointICAO, ToPoint.MagneticVariation AS ToPointMagneticVariation, ToPoint.Frequency AS ToPointFrequency, ToPoint.Name AS ToPointName ";
                string fromQuery = " FROM [dbo].[AirwaySegment] " +
                                   " INNER JOIN [dbo].[Point] FromPoint ON [AirwaySegment].[From] = FromPoint.Id " +
                                   " INNER JOIN [dbo].[Point] ToPoint ON [AirwaySegment].[To] = ToPoint.Id ";

                // DescriptionCode is stored as text, so it is converted to int to sort
                // numerically, for example 1, 2, 10, 100 instead of 1, 10, 100, 2. Grouping by
                // Airway first keeps each airway's segments together and in path order, which the
                // end-to-end merge relies on.
                const string orderByDescriptionCode = " ORDER BY [AirwaySegment].[Airway], TRY_CONVERT(int, [AirwaySegment].[DescriptionCode]) asc",
                             orderByOrder = " ORDER BY [AirwaySegment].[Airway], [AirwaySegment].[Order] asc";

                using (SqlConnection conn = new SqlConnection(ConnectionString))
                {
                    conn.Open();

                    selectAirwaySegmentQuery += fieldList + fromQuery;
                    //This is definitely a WTF, but it's the only way to make the ordering correct while also allowing null entries
                    //Ex orders 1, 2, 10, 100, null, null   As opposed to 1, 10, 100, 2, null, null
                    if (m_UseDescriptionCodeAsSortOrderInAirwaySegments)
                    {
                        selectAirwaySegmentQuery += orderByDescriptionCode;
                    }
                    else
                    {
                        selectAirwaySegmentQuery += orderByOrder;
                    }

                    using (SqlCommand cmd = new SqlCommand(selectAirwaySegmentQuery, conn))
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        int aswIdI = reader.GetOrdinal("Id"),
                            aswAirwayI = reader.GetOrdinal("Airway"),
                            aswDirectionI = reader.GetOrdinal("Direction"),
                            aswLevelI = reader.GetOrdinal("Level"),
                            aswMaxFlightLevelI = reader.GetOrdinal("MaxFlightLevel"),
                            aswMinFlightLevelI = reader.GetOrdinal("MinFlightLevel"),
                            aswMinFlightLevelReverseI = reader.GetOrdinal("MinFlightLevelReverse"),
                            aswRouteTypeI = reader.GetOrdinal("RouteType"),
                            aswCruiseTableI = reader.GetOrdinal("CruiseTable"),
                            aswDescriptionCodeI = reader.GetOrdinal("DescriptionCode"),
                            aswOrderI = reader.GetOrdinal("Order"),
                            aswFromPointIdI = reader.GetOrdinal("FromPointId"),
                            aswFromPointLatitudeI = reader.GetOrdinal("FromPointLatitude"),
                            aswFromPointLongitudeI = reader.GetOrdinal("FromPointLongitude"),
                            aswFromPointFIRI = reader.GetOrdinal("FromPointFIR"),
                            aswFromPointUIRI = reader.GetOrdinal("FromPointUIR"),
                            aswFromPointIdentifierI = reader.GetOrdinal("FromPointIdentifier"),
                            aswFromPointICAOI = reader.GetOrdinal("FromPointICAO"),
                            aswFromPointMagneticVariationI = reader.GetOrdinal("FromPointMagneticVariation"),
                            aswFromPointFrequencyI = reader.GetOrdinal("FromPointFrequency"),
                            aswFromPointNameI = reader.GetOrdinal("FromPointName"),
                            aswToPointIdI = reader.GetOrdinal("ToPointId"),
                            aswToPointLatitudeI = reader.GetOrdinal("ToPointLatitude"),
                            aswToPointLongitudeI = reader.GetOrdinal("ToPointLongitude"),
                            aswToPointFIRI = reader.GetOrdinal("ToPointFIR"),
                            aswToPointUIRI = reader.GetOrdinal("ToPointUIR"),
                            aswToPointIdentifierI = reader.GetOrdinal("ToPointIdentifier"),
                            aswToPointICAOI = reader.GetOrdinal("ToPointICAO"),
                            aswToPointMagneticVariationI = reader.GetOrdinal("ToPointMagneticVariation"),
                            aswToPointFrequencyI = reader.GetOrdinal("ToPointFrequency"),
                            aswToPointNameI = reader.GetOrdinal("ToPointName");

                        while (reader.Read())
                        {
                            // These string columns are read without a DBNull check, so a null in
                            // any of them throws. Interning shares the many repeated FIR, UIR and
                            // similar values across all points.
                            IPoint from = new EPoint(reader.GetInt32(aswFromPointIdI),
                                                    reader.GetDouble(aswFromPointLatitudeI),
                                                    reader.GetDouble(aswFromPointLongitudeI),
                                                    string.Intern(reader.GetString(aswFromPointFIRI)),
                                                    string.Intern(reader.GetString(aswFromPointUIRI)),
                                                    string.Intern(reader.GetString(aswFromPointIdentifierI)),
                                                    string.Intern(reader.GetString(aswFromPointICAOI).Trim()),
                                                    string.Intern(reader.GetString(aswFromPointMagneticVariationI)),
                                                    string.Intern(reader.GetString(aswFromPointFrequencyI)),
                                                    string.Intern(reader.GetString(aswFromPointNameI)));
                            IPoint to = new EPoint(reader.GetInt32(aswToPointIdI),
                                                  reader.GetDouble(aswToPointLatitudeI),
                                                  reader.GetDouble(aswToPointLongitudeI),
                                                  string.Intern(reader.GetString(aswToPointFIRI)),
                                                  string.Intern(reader.GetString(aswToPointUIRI)),
                                                  string.Intern(reader.GetString(aswToPointIdentifierI)),
                                                  string.Intern(reader.GetString(aswToPointICAOI).Trim()),
                                                  string.Intern(reader.GetString(aswToPointMagneticVariationI)),
                                                  string.Intern(reader.GetString(aswToPointFrequencyI)),
                                                  string.Intern(reader.GetString(aswToPointNameI)));

                            // Every segment's Airway id must already be a key in IdToAirway, so
                            // airways have to be imported before segments or the indexer throws
                            // KeyNotFoundException.
                            EAirway airway = IdToAirway[reader.GetInt32(aswAirwayI)];
                            // A null Direction or RouteType is stored as 0.
                            short direction = (short)(reader.IsDBNull(aswDirectionI) ? 0 : reader.GetInt32(aswDirectionI)),
                                  routeType = (short)(reader.IsDBNull(aswRouteTypeI) ? 0 : reader.GetInt32(aswRouteTypeI));

                            //Old text can just be 1 thru 999 (Meaning Airway Order). Newer text appears to be FU200ML/UL, FU198CL/DL, FU196VL
                            short order = 0;
                            string description = string.Empty;
                            if (m_UseDescriptionCodeAsSortOrderInAirwaySegments)
                            {
                                // TryParse leaves order at 0 when the code is not a plain number,
                                // such as a letter code, so those segments all get order 0.
                                // A DBNull DescriptionCode also leaves order at 0.
                                if (!reader.IsDBNull(aswDescriptionCodeI)) { short.TryParse(string.Intern(reader.GetString(aswDescriptionCodeI)), out order); }
                            }
                            else
                            {
                                if (!reader.IsDBNull(aswDescriptionCodeI)) { description = string.Intern(reader.GetString(aswDescriptionCodeI)); }
                                // The Order column is read as Int32 and narrowed to short, so
                                // values above 32767 wrap around.
                                order = (short)reader.GetInt32(aswOrderI);
                            }

                                EAirwaySegment airwaySegment = new EAirwaySegment(
                                    reader.GetInt32(aswIdI),
                                    from,
                                    to,
                                    direction,
                                    reader.GetInt32(aswLevelI),
                                    string.Intern(reader.GetString(aswMaxFlightLevelI)),
                                    string.Intern(reader.GetString(aswMinFlightLevelI)),
                                    string.Intern(reader.GetString(aswMinFlightLevelReverseI)),
                                    routeType,
                                    description,
                                    order,
                                    string.Intern(reader.GetString(aswCruiseTableI)),
                                    airway);

                            AirwaySegments.Add(airwaySegment);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // The error is written to the console and rethrown, so callers still see the
                // failure.
                Console.WriteLine(ex.ToString());
                throw;
            }
        }

        

        /// <summary>
        /// This reads the distinct area codes into a fresh list, in ascending order. A null
        /// AreaCode throws in GetString.
        /// </summary>
        private void ImportAirwayAreaCodes()
        {
            try
            {
                m_Log.Debug("Importing Airway AreaCodes");
                AirwayAreaCodes = new List<string>();

                string selectAreaCodesQuery = "SELECT DISTINCT AreaCode FROM Airway ORDER BY AreaCode";

                using (SqlConnection conn = new SqlConnection(ConnectionString))
                {
                    conn.Open();

                    using (SqlCommand cmd = new SqlCommand(selectAreaCodesQuery, conn))
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        int aAreaCodeI = reader.GetOrdinal("AreaCode");

                        while (reader.Read())
                        {
                            AirwayAreaCodes.Add(reader.GetString(aAreaCodeI));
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
        /// This reads the distinct cruise table names, sorted in ascending order. A null value
        /// would throw in GetString.
        /// </summary>
        private void ImportAirwaySegmentCruiseTables()
        {
            try
            {
                m_Log.Debug("Importing Airway Segment CruiseTables");
                AirwaySegmentCruiseTables = new List<string>();

                string selectCruiseTablesQuery = "SELECT DISTINCT CruiseTable FROM AirwaySegment ORDER BY CruiseTable";

                using (SqlConnection conn = new SqlConnection(ConnectionString))
                {
                    conn.Open();

                    using (SqlCommand cmd = new SqlCommand(selectCruiseTablesQuery, conn))
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        int aAreaCodeI = reader.GetOrdinal("CruiseTable");

                        while (reader.Read())
                        {
                            AirwaySegmentCruiseTables.Add(reader.GetString(aAreaCodeI));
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
        /// This groups airways by Identifier. Airways whose identifier is unique are kept as they
        /// are, and each group with duplicates is replaced by the result of GetMergedAirways, which
        /// may hold fewer airways than it received.
        /// </summary>
        private void MergeAirways()
        {
            // create a dictionary of that airway identifiers, and keeps track of any 
            // multiple airways that have the same identifier
            var d = new Dictionary<string, List<EAirway>>();
            foreach (var a in Airways)
            {
                if (!d.ContainsKey(a.Identifier))
                    d.Add(a.Identifier, new List<EAirway>());

                d[a.Identifier].Add(a);
            }

            // Create an airway list and manage airways that have duplicate identifiers
            var airways = new List<EAirway>();
            // first, just add the simple airways to the collection
            foreach (var a in d.Where(a => a.Value.Count == 1).Select(a => a.Value))
            {
                airways.AddRange(a);
            }
            // Now manage the duplicate airways
            foreach (var a in d.Where(a => a.Value.Count > 1).Select(a => a.Value))
            {
                var merged = GetMergedAirways(a);
                var r = merged.ToList();
                airways.AddRange(r);
            }

            // reset the airways
            Airways = airways;
        }

        /// <summary>
        /// This joins airways that share an identifier and meet end to end. It recurses while one
        /// pass still leaves more than one merged airway. Airways found linked to another are added
        /// back to every result, and a null input gives an empty list.
        /// </summary>
        private IEnumerable<EAirway> GetMergedAirways(IEnumerable<EAirway> airways)
        {
            // if airways is null, we can't do anything, so just return an empty collection
            if (airways == null)
                return new List<EAirway>();

            var airwaysToMerge = airways.ToList();
            // if there is only one airway to check, then it has already been merged, 
            // so we can just return that airway 
            if (airwaysToMerge.Count == 1)
                return airwaysToMerge;

            // if there are at least 2, then we anaylize them. otherwise we return empty list
            if (airwaysToMerge.Count >=2 )
            {
                // build a collection of airways ands any other airways that can connect to them
                var connectedAirways = BuildConnectedAirwaysCollection(airwaysToMerge);

                // get a list of all the airways that have already been merged
                var mergedAirways = airwaysToMerge.Where(airway => 
                    SqlReader.IsAirwayMergedWithAnother(airway, connectedAirways)).ToList();

                // create an empty collection of merged airways to send to the next iteration if needed
                List<EAirway> airwaysMergedInDuplicateAnalysis = new List<EAirway>();

                // create a dictionary to pull out the ids and create the database command
                // each item has a key of the merged airway, and values of the airway ids that fed into it
                Dictionary<int, List<int>> mergedAirwaysDic = new Dictionary<int, List<int>>();

                // loop through every connected airway that is still in the collection
                foreach (var airway in connectedAirways.Keys)
                {
                    // skip airways that were already merged into another airway
                    if (mergedAirwaysDic.Any(m => m.Value.Contains(airway.Id)))
                        continue;

                    // loop through each of the connected airways (Sorted by segment count descending)
                    // this way the longest airway is chosen first and we don't get weird segmenting patterns 
                    foreach (var duplicateAirway in connectedAirways[airway].OrderByDescending(a => a.Segments.Count))
                    {
                        // get the merged airway, if there is one
                        EAirway connectedAirway = GetAirwayToConnect(duplicateAirway, mergedAirwaysDic, airwaysMergedInDuplicateAnalysis);

                        // if we have two different airways, we need to merge them
                        if (airway != null && connectedAirway != null)
                        {
                            // join the airways together if they fit
                            EAirway mergedAirway = TryMergeAirways(new List<EAirway>() { airway, connectedAirway });

                            if (mergedAirway != null)
                            {
                                // build the area code if needed
                                if (!mergedAirway.AreaCode.Contains(airway.AreaCode))
                                    mergedAirway.AreaCode += ";" + airway.AreaCode;
                                if (!mergedAirway.AreaCode.Contains(connectedAirway.AreaCode))
                                    mergedAirway.AreaCode += ";" + connectedAirway.AreaCode;

                                // build out the database command
                                if (!mergedAirwaysDic.ContainsKey(mergedAirway.Id))
                                    mergedAirwaysDic.Add(mergedAirway.Id, new List<int>());

                                // A merged airway is never recorded as feeding itself; only the
                                // other ids go into its list.
                                if (airway.Id != mergedAirway.Id)
                                    mergedAirwaysDic[mergedAirway.Id].Add(airway.Id);
                                if (connectedAirway.Id != mergedAirway.Id)
                                    mergedAirwaysDic[mergedAirway.Id].Add(connectedAirway.Id);

                                // add the new merged airway to the list of already merged airways
                                if (!airwaysMergedInDuplicateAnalysis.Any(a => a.IsMergedWith(mergedAirway)))
                                    airwaysMergedInDuplicateAnalysis.Add(mergedAirway);
                            }
                        }
                    } // end duplicate airway loop

                } // end all duplicate airway dictionaries

                // clean out the airways that are included in the merged ones
                if (airwaysMergedInDuplicateAnalysis.Any(airway => mergedAirwaysDic.Any(m => m.Value.Contains(airway.Id))))
                {
                    // Airways that were themselves folded into another merged airway are removed,
                    // leaving only the survivors of this pass. ToList makes a copy so the list can
                    // be changed while looping.
                    foreach (var a in airwaysMergedInDuplicateAnalysis.Where(airway => mergedAirwaysDic.Any(m => m.Value.Contains(airway.Id))).ToList())
                    {
                        airwaysMergedInDuplicateAnalysis.Remove(a);
                    }
                }

                // if there is only one segment in the airways that were merged, then we can just return them
                if (airwaysMergedInDuplicateAnalysis.Count == 1)
                {
                    airwaysMergedInDuplicateAnalysis.AddRange(mergedAirways);
                    return airwaysMergedInDuplicateAnalysis;
                }
                // if there are more than one airway, do the whole process again
                else
                {
                    // merge all the segments that we merged in this last process 
                    var mergedAirwayCollection = GetMergedAirways(airwaysMergedInDuplicateAnalysis).ToList();
                    if (mergedAirwayCollection.Any())
                    {
                        mergedAirwayCollection.AddRange(mergedAirways);
                        return mergedAirwayCollection;
                    }
                }
                
                // if we couldn't join any of the airways, just return the merged collection for this iteration
                airwaysMergedInDuplicateAnalysis.AddRange(mergedAirways);
                return airwaysMergedInDuplicateAnalysis;
            }
            else
                return new List<EAirway>();
        }

        /// <summary>
        /// This swaps the candidate for the merged airway that already contains it. It first
        /// follows the candidate's own entry in the dictionary, then looks for a merged airway
        /// whose list holds the candidate's id. It returns the candidate unchanged when neither
        /// applies.
        /// </summary>
        private EAirway GetAirwayToConnect(EAirway candidateAirway, Dictionary<int, List<int>> mergedAirways, List<EAirway> airwayList)
        {
            EAirway retval = candidateAirway;

            // check the airway to the dictionary of airways that were already merged
            // if it was already merged, we need to use the mergedAirway to connect
            if (mergedAirways.ContainsKey(retval.Id))
            {
                // get the merged airway ids
                List<int> mergedAirway = mergedAirways[retval.Id];
                // check that it isn't already in the airway (Had an issue where airways connected to themselves...)
                // also double check that we can actually find the other merged airways in our original list of airways
                if (!mergedAirway.Any(a => a == retval.Id) && airwayList.Any(a => mergedAirway.Any(m => a.Id == m)))
                {
                    foreach (var a in airwayList)
                    {
                        if (mergedAirway.Contains(a.Id))
                            retval = a;
                    }
                }
            }

            // if the airway is not a direct match to a merged airway, check the target airways
            // of the merged airway dictionary to see if it is in there            
            if (mergedAirways.Any(a => a.Value.Contains(retval.Id)))
            {
                // The first matching entry wins. When the key's airway is not found in airwayList,
                // retval stays as it was.
                int mergedId = mergedAirways.FirstOrDefault(a => a.Value.Contains(retval.Id)).Key;
                foreach (var a in airwayList)
                {
                    if (a.Id == mergedId)
                        retval = a;
                }
            }

            return retval;
        }

        /// <summary>
        /// For each airway this maps it to every other airway in the list that meets it end to end.
        /// Airways with no connection get no key, and airways are compared by Id, so equal ids
        /// never pair.
        /// </summary>
        private Dictionary<EAirway, List<EAirway>> BuildConnectedAirwaysCollection(List<EAirway> airwayList)
        {
            var retval = new Dictionary<EAirway, List<EAirway>>();

            // loop through all the airways in the list
            foreach (var airway in airwayList)
            {
                // loop through every airway that is different from the current airway
                foreach (var otherAirway in airwayList.Where(a => a.Id != airway.Id).ToList())
                {
                    // see if the airways connect
                    if (AreAirwaysConnected(airway, otherAirway))
                    {
                        // check to see if this airway is already connected 
                        if (retval.ContainsKey(airway))
                        {
                            var connectedAirwayList = retval[airway];
                            if (!connectedAirwayList.Any(a => a == otherAirway))
                                connectedAirwayList.Add(otherAirway);
                        }
                        else
                            retval.Add(airway, new List<EAirway>() { otherAirway });
                    }
                }
            }

            return retval;
        }

        /// <summary>
        /// Try-Merge Airways into a single airway
        /// If no airways are merged, return null
        /// </summary>
        /// <param name="airways"></param>
        /// <returns></returns>
        private EAirway TryMergeAirways(IEnumerable<EAirway> airways)
        {
            // we have to return something, so it's the empty airway by default
            EAirway retval = null;

            // check for bad entities
            if (airways == null)
                return retval;
            List<EAirway> airwayList = airways.ToList();
            if (!airwayList.Any())
                return retval;
            
            // create a list of ids, in case we join any airways, we need to make sure it is resolved down to one
            // an airway id of "0" means that the airway is completed
            List<int> remainingIds = airwayList.Select(a => a.Id).ToList();

            // start with the first airway as the temp airway and remove it from the list of remaining airway ids
            EAirway tempAirway = airwayList.First();
            // Only the first airway's id is removed here; every other id must be removed by a join
            // for the merge to count as complete.
            remainingIds.Remove(tempAirway.Id);

            // Each pass joins one airway that touches an end of tempAirway. The loop ends only
            // once no other airway in the list connects, so it relies on a join changing
            // tempAirway's end points.
            while (airwayList.Any(a => a.Id != tempAirway.Id && AreAirwaysConnected(a, tempAirway)))
            {
                EAirway airwayToJoin = airwayList.FirstOrDefault(a => a.Id != tempAirway.Id && AreAirwaysConnected(a, tempAirway)); ;

                // if Airway A To points to ID333, and airway B From points to ID333, then airway A is merged with B
                if (tempAirway.Segments.Last().To.Id == airwayToJoin.Segments.First().From.Id)
                {
                    // Segments are copied by appending onto the first airway's own list, so the
                    // first airway in the input is mutated and comes back as the merged airway,
                    // keeping its Id.
                    tempAirway.Segments.AddRange(airwayToJoin.Segments);
                    tempAirway.MergedWith(airwayToJoin.Id);
                }

                // if Airway A From points to ID333, and airway B To points to ID333, then airway B is merged with A
                if (tempAirway.Segments.First().From.Id == airwayToJoin.Segments.Last().To.Id)
                {
                    tempAirway.Segments.InsertRange(0, airwayToJoin.Segments);
                    tempAirway.MergedWith(airwayToJoin.Id);
                }

                // we merged the airway in, so remove it from the list
                remainingIds.Remove(airwayToJoin.Id);
            }

            // if we resolved down to one airway, then return that airway. If not, return null
            if (!remainingIds.Any())
                retval = tempAirway;

            return retval;
        }

        private bool AreAirwaysConnected(EAirway a1, EAirway a2)
        {
            // An airway with a null or empty segment list never connects, which keeps the Last()
            // and First() calls below from throwing.
            if (a1.Segments == null || !a1.Segments.Any()
               || a2.Segments == null || !a2.Segments.Any())
                return false;

            // check to see hat the last Airway segment To Point ID that is NOT 0 in airway 1
            // connects to the first Airway segment Form Point ID in airway 2
            bool precededBy = a1.Segments.Last().To.Id == a2.Segments.First().From.Id,
                // and check if airway 1 segment From Point ID that is NOT 0 in airway 1 connects
                // to the last Airway segment To Point ID in airway 2
                succeededBy = a1.Segments.First().From.Id == a2.Segments.Last().To.Id;

            return precededBy || succeededBy;
        }

        /// <summary>
        /// An airway that no other airway of its identifier connects to is complete as it stands:
        /// it is kept beside the airways that the merge joins.
        /// </summary>
        private static bool IsAirwayMergedWithAnother(EAirway airway, Dictionary<EAirway, List<EAirway>> connectedAirways)
        {
            return !connectedAirways.ContainsKey(airway);
        }

        #region Insert or Update

        public int GetNextAirwaySegmentOrder(EAirway airway)
        {
            if (airway == null)
                throw new Exception("Cannot retrieve next airway segment order - airway is null");

            using (SqlConnection conn = new SqlConnection(ConnectionString))
            using (SqlCommand cmd = new SqlCommand())
            {
                cmd.Connection = conn;

                cmd.CommandText = "SELECT Top 1 [Order] FROM AirwaySegment WHERE Airway = @Airway ORDER BY [Order] Desc";
                cmd.Parameters.AddWithValue("@Airway", airway.Id);

                conn.Open();

                // ExecuteScalar yields null when the airway has no segments yet, so this returns
                // 1; a DBNull Order also gives 1. With orders 1, 2 and 10 stored, the descending
                // sort picks 10 and this returns 11.
                object result = cmd.ExecuteScalar();
                return (result == null || result == DBNull.Value) ? 1 : (int)result + 1;
            }
        }
        #endregion
        #endregion
    }
}
