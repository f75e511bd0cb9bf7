/*
 * Holds a navigation data set read from a SqlReader in memory and answers route-building lookups
 * over it. The constructor copies the reader's collections into properties and builds indexes:
 * point id to point, identifier to points of each kind, and airway segments grouped by start and
 * end point. Airport procedures (SIDs, STARs, approaches, departure and arrival points), the
 * point-to-airway string map and the combined point list are fetched or built on first request and
 * kept, each behind its own lock object. DCT segments and the tool version are also cached,
 * without a lock. Bounding-box checks go through the static IsWithinLimits, which both the point
 * filter and the DCT queries use.
 */
using SelnoTix.NavigationDatabase.Entity;
using System.Linq;
using SelnoTix.NavigationDatabase.Foundation;
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Collections.Generic;

namespace SelnoTix.NavigationDatabase.Route
{
    public class NavigationRepository
    {
        /// <summary>
        /// Shared by all instances; only LoadSRSRouteItems writes to it, to log timing of the
        /// chunked load.
        /// </summary>
        private static SelnoTix.Utility.ASErrorHandling.ASLog m_Log = SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(typeof(NavigationRepository));
        /// <summary>
        /// One lock object per lazily filled cache, so a SID lookup does not wait on a STAR or
        /// approach lookup; this one guards the first build of AllWayPoints.
        /// </summary>
        private readonly object m_AllWaypointsLockObject = new object();
        private readonly object m_AirportIdToSTAR_LockObject = new object();
        private readonly object m_AirportIdToSID_LockObject = new object();
        private readonly object m_AirportIdToDepPoints_LockObject = new object();
        private readonly object m_AirportIdToArrPoints_LockObject = new object();
        private readonly object m_AirportIdToApproach_LockObject = new object();
        private readonly object m_LoadSRSRouteItems_LockObject = new object();
        private readonly object m_PointAirwayCollection_LockObject = new object();

        /// <summary>
        /// Point id to a slash-delimited list of airway identifiers such as "/A1/B2/", left null
        /// until GetAirwaysFromPointId first needs it.
        /// </summary>
        private Dictionary<int, string> pointAirwayCollection;
        /// <summary>
        /// Kept after construction because procedures, DCT segments, SRS items, the tool version
        /// and the validity dates are all read from it on demand.
        /// </summary>
        private SqlReader m_SqlReader;

        /// <summary>
        /// The reader's Runways, Waypoints, navaid, Airways and AirwaySegments collections are
        /// enumerated here, so they must be non-null when the repository is built; only the
        /// collections behind null checks below may be missing.
        /// </summary>
        public NavigationRepository(SqlReader sqlReader)
        {
            m_SqlReader = sqlReader;

            PositionFactor = m_SqlReader.PositionFactor;
            Airports = m_SqlReader.Airports;
            // The five procedure caches start empty and are filled per airport by the
            // Get...ForAirport methods.
            AirportIdToSID = new Dictionary<string, IEnumerable<ESIDSTAR>>();
            AirportIdToDepPoints = new Dictionary<string, IEnumerable<ESIDSTAR>>();
            AirportIdToSTAR = new Dictionary<string, IEnumerable<ESIDSTAR>>();
            AirportIdToArrPoints = new Dictionary<string, IEnumerable<ESIDSTAR>>();
            AirportIdToApproach = new Dictionary<string, IEnumerable<ESIDSTAR>>();
            Runways = new List<ERunway>(m_SqlReader.Runways.Values);
            TerminalPoints = m_SqlReader.TerminalPoints;
            // ToDictionary throws if two waypoints share a PointId, so ids must be unique within
            // each reader collection; the same holds for the navaid dictionaries below.
            Waypoints = m_SqlReader.Waypoints.ToDictionary(w => w.PointId, w => w);
            // Must run after Waypoints is set, since the identifier index is built from it; the
            // same order applies to the VHF and NDB indexes.
            IdentifierToWaypoints = GetIdentifierToWaypoints(Waypoints);
            TerminalWaypoints = m_SqlReader.TerminalWaypoints.ToDictionary(w => w.PointId, w => w);
            VHFNavaids = m_SqlReader.VHFNavaids.ToDictionary(v => v.PointId, v => v);
            IdentifierToVHFNavaids = GetIdentifierToVHFNavaids(VHFNavaids);
            TerminalVHFNavaids = m_SqlReader.TerminalVHFNavaids.ToDictionary(v => v.PointId, v => v);
            NDBNavaids = m_SqlReader.NDBNavaids.ToDictionary(n => n.PointId, n => n);
            IdentifierToNDBNavaids = GetIdentifierToNDBNavaids(NDBNavaids);
            TerminalNDBNavaids = m_SqlReader.TerminalNDBNavaids.ToDictionary(n => n.PointId, n => n);
            // Keeps only the Waypoints entries whose point id is a key in the reader's
            // PseudoNamedWaypointIdentifiers; navaids and terminal points are never included.
            PseudoNamedWaypoints = Waypoints.Where(w => m_SqlReader.PseudoNamedWaypointIdentifiers.ContainsKey(w.Key)).ToDictionary(i => i.Key, i => i.Value);
            AirwaySegments = m_SqlReader.AirwaySegments;
            Airways = m_SqlReader.Airways;
            AirwayAreaCodes = m_SqlReader.AirwayAreaCodes;
            AirwaySegmentCruiseTables = m_SqlReader.AirwaySegmentCruiseTables;
            // Grouping by Identifier and taking one identifier per group leaves each airway
            // identifier once, so airways made of several records still give a single set entry.
            AirwayIdentifiers = new HashSet<string>((from a in Airways
                                                     group a by a.Identifier
                    into g
                                                     select g.First().Identifier).ToList());
            ApprovedAirports = m_SqlReader.ApprovedAirports;
            
            // The optional collections here and below stay null on the repository when the reader
            // has none, so callers must null-check them; RestrictedAirspaces is the exception and
            // gets an empty list instead.
            if (m_SqlReader.FirUirAirspaces != null)
            {
                Airspaces = m_SqlReader.FirUirAirspaces.Values.ToList();
            }

            if (m_SqlReader.PointAdjacentAirspaces != null)
            {
                PointAdjacentAirspaces = m_SqlReader.PointAdjacentAirspaces;
            }

            // Needs AirwaySegments assigned first; the two resulting indexes let a caller find
            // every segment leaving or reaching a point without scanning all segments.
            CreateAirwaySegmentsPoints(AirwaySegments, out var airwaySegmentsSourcePoints, out var airwaySegmentsTargetPoints);
            AirwaySegmentsSourcePoints = airwaySegmentsSourcePoints;
            AirwaySegmentsTargetPoints = airwaySegmentsTargetPoints;

            if (m_SqlReader.GridMoraElements != null)
            {
                GridMoraElements = m_SqlReader.GridMoraElements;
            }

            if (m_SqlReader.RADDataElements != null)
            {
                RADDataElements = m_SqlReader.RADDataElements;
            }

            if (m_SqlReader.SRSDataElements != null)
            {
                SRSDataElements = m_SqlReader.SRSDataElements;
            }

            if (m_SqlReader.RADFLLimitElements != null)
            {
                RADFLLimitElements = m_SqlReader.RADFLLimitElements;
            }

            if (m_SqlReader.CDRDataElements != null)
            {
                CDRDataElements = m_SqlReader.CDRDataElements;
            }

            if (m_SqlReader.CDRAirways != null)
            {
                CDRAirways = m_SqlReader.CDRAirways;
            }

            if (m_SqlReader.PaxInfoElements != null)
            {
                PaxInfoElements = m_SqlReader.PaxInfoElements;
            }

            if (m_SqlReader.RestrictiveAirspaces == null)
            {
                RestrictedAirspaces = new List<ERestrictedAirspace>();
            }
            else
            {
                RestrictedAirspaces = m_SqlReader.RestrictiveAirspaces.Values.ToList();
            }

            if (m_SqlReader.CDRDataElements != null)
            {
                CDRDataElements = m_SqlReader.CDRDataElements;
            }
        }

        /// <summary>
        /// Taken from the reader once at construction; later changes on the reader are not
        /// reflected.
        /// </summary>
        public int PositionFactor { get; private set; }

        public List<EAirport> Airports { get; private set; }

        /// <summary>
        /// Per-airport procedure caches keyed by the airport's Identifier string; entries are added
        /// on first lookup and never removed or refreshed.
        /// </summary>
        private Dictionary<string, IEnumerable<ESIDSTAR>> AirportIdToSTAR { get; set; }

        private Dictionary<string, IEnumerable<ESIDSTAR>> AirportIdToApproach { get; set; }

        private Dictionary<string, IEnumerable<ESIDSTAR>> AirportIdToSID { get; set; }

        private Dictionary<string, IEnumerable<ESIDSTAR>> AirportIdToDepPoints { get; set; }

        private Dictionary<string, IEnumerable<ESIDSTAR>> AirportIdToArrPoints { get; set; }

        public List<SelnoTix.NavigationDatabase.Entity.ERunway> Runways { get; private set; }
        
        public List<SelnoTix.NavigationDatabase.Entity.ETerminalPoint> TerminalPoints { get; private set; }

        public Dictionary<int, SelnoTix.NavigationDatabase.Entity.EWaypoint> Waypoints { get; private set; }

        public Dictionary<string, List<SelnoTix.NavigationDatabase.Entity.EWaypoint>> IdentifierToWaypoints { get; private set; }

        public Dictionary<int, SelnoTix.NavigationDatabase.Entity.EWaypoint> TerminalWaypoints { get; private set; }

        public Dictionary<int, SelnoTix.NavigationDatabase.Entity.EVHFNavaid> VHFNavaids { get; private set; }

        public Dictionary<string, List<EVHFNavaid>> IdentifierToVHFNavaids { get; private set; }

        public Dictionary<int, EVHFNavaid> TerminalVHFNavaids { get; private set; }

        public Dictionary<int, ENDBNavaid> NDBNavaids { get; private set; }

        public Dictionary<string, List<ENDBNavaid>> IdentifierToNDBNavaids { get; private set; }

        public Dictionary<int, ENDBNavaid> TerminalNDBNavaids { get; private set; }

        public Dictionary<int, SelnoTix.NavigationDatabase.Entity.EWaypoint> PseudoNamedWaypoints { get; private set; }

        /// <summary>
        /// Waypoints, NDB and VHF navaids combined, built on the first GetAllWaypoints call.
        /// </summary>
        public List<IPoint> AllWayPoints { get; private set; }

        public List<EAirwaySegment> AirwaySegments { get; private set; }

        /// <summary>
        /// Airway segments grouped by their From point; the dictionary uses the point type's own
        /// equality for keys.
        /// </summary>
        public Dictionary<IPoint, List<EAirwaySegment>> AirwaySegmentsSourcePoints { get; private set; }

        /// <summary>
        /// Airway segments grouped by their To point, built in the same pass as the source index.
        /// </summary>
        public Dictionary<IPoint, List<EAirwaySegment>> AirwaySegmentsTargetPoints { get; private set; }

        public List<EAirway> Airways { get; private set; }

        public List<string> AirwayAreaCodes { get; private set; }

        public List<string> AirwaySegmentCruiseTables { get; private set; }

        public HashSet<string> AirwayIdentifiers { get; set; }

        public List<EAirport> ApprovedAirports { get; private set; }

        public List<EAirspace> Airspaces { get; private set; }

        public List<EPointAdjacentAirspace> PointAdjacentAirspaces { get; private set; }

        public List<OceanicEdge> OceanicEdges { get; private set; }

        public List<EGridMora> GridMoraElements { get; set; }

        public List<ERADData> RADDataElements { get; set; }

        public Dictionary<int, ESRSData> SRSDataElements { get; set; }

        public List<ERADFLLimit> RADFLLimitElements { get; set; }

        /// <summary>
        /// Loaded from the reader by GetAllDCTSegments when null or empty.
        /// </summary>
        private List<DCTEdge> DCTSegments { get; set; }

        private List<DCTSegmentType> DCTSegmentTypes { get; set; }

        /// <summary>
        /// Passes SRS records to the reader for loading. Input over 1000 items is split into chunks
        /// of 1000 that load in parallel tasks; smaller input goes in one call. The whole method
        /// runs under its own lock, so a second caller waits until every chunk of the first has
        /// finished.
        /// </summary>
        public void LoadSRSRouteItems(IEnumerable<ESRSData> srsDataCollection)
        {
            lock (m_LoadSRSRouteItems_LockObject)
            {
                // A null collection is ignored without logging anything.
                if (srsDataCollection == null)
                {
                    return;
                }

                var startTime = DateTime.UtcNow;
                m_Log.Debug("Creating Temp Collection from SRS Data Collection");
                // Materialised once so Count and the chunking below do not re-enumerate the
                // caller's sequence.
                var tempCollection = srsDataCollection.ToList();
                var endTime = DateTime.UtcNow;
                var elapse = endTime.Subtract(startTime);
                m_Log.DebugFormat("Temp Collection Created in {0} milliseconds", elapse.TotalMilliseconds);

                // Chunk size. Example: 2500 records give three tasks with 1000, 1000 and 500
                // items; exactly 1000 records take the single-call branch.
                var takeVariable = 1000;
                if (tempCollection.Count > takeVariable)
                {
                    m_Log.Debug("Loading SRS Route Items for SRS Data Collection");

                    var tasks = new List<System.Threading.Tasks.Task>();
                    DateTime chunckStart = DateTime.UtcNow;
                    var tempData = tempCollection;
                    while (tempData.Any())
                    {

                        m_Log.Debug("Getting next chunk of SRS Data");

                        var getNextChunkStartTime = DateTime.UtcNow;
                        var chunk = tempData.Take(takeVariable);
                        var getNextChunkEndTime = DateTime.UtcNow;
                        var getNextChunkSpan = getNextChunkEndTime.Subtract(getNextChunkStartTime);

                        m_Log.DebugFormat("Next chunk of SRS Data retrieved in {0} milliseconds", getNextChunkSpan.TotalMilliseconds);

                        var task = System.Threading.Tasks.Task.Run(() =>
                        {
                            m_Log.Debug("Loading SRS Route Items for chunk of SRS Data");
                            // Chunks run concurrently on the thread pool, so the reader's
                            // LoadSRSRouteItems is called from several threads at once.
                            m_SqlReader.LoadSRSRouteItems(chunk);
                        });

                        m_Log.Debug("Adding task to list of tasks");
                        tasks.Add(task);

                        m_Log.Debug("Skipping chunk in Id Collection");
                        // Skip followed by ToList makes a new, shorter list, so the loop ends once
                        // every record has been handed to a task.
                        tempData = tempData.Skip(takeVariable).ToList();

                        var skipEndTime = DateTime.UtcNow;
                        var skipElapse = skipEndTime.Subtract(chunckStart);

                        m_Log.DebugFormat("Chunk skipped in Id Collection - process next chunck. Time used: {0} milliseconds", skipElapse.TotalMilliseconds);

                        chunckStart = DateTime.UtcNow;
                    }

                    // Blocks until all chunks are loaded; if any task throws, WaitAll throws an
                    // AggregateException and the lock is released as the exception leaves the
                    // method.
                    System.Threading.Tasks.Task.WaitAll(tasks.ToArray());
                }
                else
                {
                    m_SqlReader.LoadSRSRouteItems(tempCollection);
                }
            }
        }

        /// <summary>
        /// Returns the slash-delimited airways through a point, for example "/A1/B2/", or an empty
        /// string for a point on no airway segment. The map is built once, on the first call, under
        /// the lock.
        /// </summary>
        public string GetAirwaysFromPointId(int pointId)
        {
            lock (m_PointAirwayCollection_LockObject)
            {
                if (pointAirwayCollection == null)
                {
                    GeneratePointAirwayCollection();
                }

                if (!pointAirwayCollection.ContainsKey(pointId))
                {
                    return string.Empty;
                }

                return pointAirwayCollection[pointId];
            }
        }

        /// <summary>
        /// Walks every segment of every airway and records the airway identifier on both end
        /// points. Example: airway A1 with segment 5 to 7, then airway B2 with segment 7 to 9,
        /// gives 5 "/A1/", 7 "/A1/B2/", 9 "/B2/".
        /// </summary>
        private void GeneratePointAirwayCollection()
        {
            pointAirwayCollection = new Dictionary<int, string>();

            foreach (EAirway airway in Airways)
            {
                foreach (EAirwaySegment segment in airway.Segments)
                {
                    if (pointAirwayCollection.ContainsKey(segment.From.PointId))
                    {
                        // Matching with the surrounding slashes stops A1 being treated as present
                        // when only A12 is listed, and keeps an airway that passes the point twice
                        // from being added twice.
                        if (!pointAirwayCollection[segment.From.PointId].Contains("/" + airway.Identifier + "/"))
                        {
                            pointAirwayCollection[segment.From.PointId] =
                                pointAirwayCollection[segment.From.PointId] + airway.Identifier + "/";
                        }
                    }
                    else
                    {
                        pointAirwayCollection.Add(segment.From.PointId, "/" + airway.Identifier + "/");
                    }

                    if (pointAirwayCollection.ContainsKey(segment.To.PointId))
                    {
                        if (!pointAirwayCollection[segment.To.PointId].Contains("/" + airway.Identifier + "/"))
                        {
                            pointAirwayCollection[segment.To.PointId] =
                                pointAirwayCollection[segment.To.PointId] + airway.Identifier + "/";
                        }
                    }
                    else
                    {
                        pointAirwayCollection.Add(segment.To.PointId, "/" + airway.Identifier + "/");
                    }
                }
            }
        }




        public List<ECDRData> CDRDataElements { get; set; }

        public Dictionary<string, List<ECDRData>> CDRAirways { get; set; }

        public List<EPaxInfoData> PaxInfoElements { get; private set; }

        public List<ERestrictedAirspace> RestrictedAirspaces { get; private set; }

        /// <summary>
        /// Groups waypoints by Identifier, since the same identifier can belong to several points.
        /// Example: waypoints with ids 10 and 20 both named ABC give "ABC" to [wp10, wp20], in
        /// dictionary enumeration order.
        /// </summary>
        private Dictionary<string, List<EWaypoint>> GetIdentifierToWaypoints(Dictionary<int, EWaypoint> waypoints)
        {
            Dictionary<string, List<EWaypoint>> IdentifierToWaypoints =
                new Dictionary<string, List<EWaypoint>>(waypoints.Count);
            foreach (var waypoint in waypoints.Values)
            {
                if (IdentifierToWaypoints.ContainsKey(waypoint.Identifier))
                {
                    IdentifierToWaypoints[waypoint.Identifier].Add(waypoint);
                } else
                {
                    IdentifierToWaypoints.Add(waypoint.Identifier, new List<EWaypoint>() { waypoint });
                }
            }
            return IdentifierToWaypoints;
        }

        /// <summary>
        /// Same grouping as GetIdentifierToWaypoints, for NDB navaids.
        /// </summary>
        private Dictionary<string, List<ENDBNavaid>> GetIdentifierToNDBNavaids(Dictionary<int, ENDBNavaid> ndbNavaids)
        {
            Dictionary<string, List<ENDBNavaid>> IdentifierToNDBNavaids =
                new Dictionary<string, List<ENDBNavaid>>(ndbNavaids.Count);
            foreach (var ndbNavaid in ndbNavaids.Values)
            {
                if (IdentifierToNDBNavaids.ContainsKey(ndbNavaid.Identifier))
                {
                    IdentifierToNDBNavaids[ndbNavaid.Identifier].Add(ndbNavaid);
                }
                else
                {
                    IdentifierToNDBNavaids.Add(ndbNavaid.Identifier, new List<ENDBNavaid>() { ndbNavaid });
                }
            }
            return IdentifierToNDBNavaids;
        }

        /// <summary>
        /// Same grouping as GetIdentifierToWaypoints, for VHF navaids.
        /// </summary>
        private Dictionary<string, List<EVHFNavaid>> GetIdentifierToVHFNavaids(Dictionary<int, EVHFNavaid> vhfNavaids)
        {
            Dictionary<string, List<EVHFNavaid>> IdentifierToVHFNavaids =
                new Dictionary<string, List<EVHFNavaid>>(vhfNavaids.Count);
            foreach (var vhf in vhfNavaids.Values)
            {
                if (IdentifierToVHFNavaids.ContainsKey(vhf.Identifier))
                {
                    IdentifierToVHFNavaids[vhf.Identifier].Add(vhf);
                }
                else
                {
                    IdentifierToVHFNavaids.Add(vhf.Identifier, new List<EVHFNavaid>() { vhf });
                }
            }
            return IdentifierToVHFNavaids;
        }

        /// <summary>
        /// Loads all DCT segments from the reader on first use and returns the cached list after
        /// that. An empty result counts as not loaded, so it is queried again on every call.
        /// </summary>
        public List<DCTEdge> GetAllDCTSegments()
        {
            if (DCTSegments == null || DCTSegments.Count == 0)
            {
                DCTSegments = m_SqlReader.LoadAllDCTSegments();
            }
            return DCTSegments;
        }

        /// <summary>
        /// Same lazy load as GetAllDCTSegments, for the DCT segment types.
        /// </summary>
        public List<DCTSegmentType> GetAllDctSegmentTypes()
        {
            if (DCTSegmentTypes == null || DCTSegmentTypes.Count == 0)
            {
                DCTSegmentTypes = m_SqlReader.LoadAllDctSegmentTypes();
            }
            return DCTSegmentTypes;
        }

        /// <summary>
        /// Returns a new list of the points inside the box, in input order. The corner arguments
        /// map onto IsWithinLimits as lower latitude, right longitude, upper latitude, left
        /// longitude.
        /// </summary>
        public List<IPoint> FilterByLatLon(IEnumerable<IPoint> collection, double lowerRightLat, double lowerRightLon, double upperLeftLat, double upperLeftLon)
        {
            var filtered = new List<IPoint>();
            foreach (var point in collection)
            {
                if (IsWithinLimits(point, lowerRightLat, lowerRightLon, upperLeftLat, upperLeftLon))
                {
                    filtered.Add(point);
                }
            }
            return filtered;
        }


        /// <summary>
        /// Builds the combined waypoint, NDB and VHF list once, rebuilding it if it is empty, and
        /// returns that cached list. Callers that change it change the cache for everyone.
        /// </summary>
        public List<SelnoTix.NavigationDatabase.Interfaces.IPoint> GetAllWaypoints(bool shouldIncludeTerminalPoints = false)
        {
            lock (m_AllWaypointsLockObject)
            {
                if (AllWayPoints == null || !AllWayPoints.Any())
                {
                    AllWayPoints = new List<IPoint>();
                    AllWayPoints.AddRange(Waypoints.Values);
                    AllWayPoints.AddRange(NDBNavaids.Values);
                    AllWayPoints.AddRange(VHFNavaids.Values);
                }
            }

            // Terminal points go into a copy, so asking for them never adds them to the cached
            // AllWayPoints.
            if (shouldIncludeTerminalPoints)
            {
                var collection = new List<IPoint>(AllWayPoints);
                collection.AddRange(TerminalPoints);
                return collection;
            }

            return AllWayPoints;
        }

        /// <summary>
        /// Collects every point with exactly this identifier, in the order waypoints, NDB navaids,
        /// VHF navaids, then optionally terminal points. The first three come from the identifier
        /// indexes; terminal points are found by a linear scan. An unknown identifier gives an
        /// empty list.
        /// </summary>
        public List<IPoint> GetAllWaypointsByIdentifier(string waypointIdentifier, bool shouldIncludeTerminalPoints = false)
        {
            List <IPoint> points = new List<IPoint>();
            if (IdentifierToWaypoints.ContainsKey(waypointIdentifier))
            {
                points.AddRange(IdentifierToWaypoints[waypointIdentifier]);
            }
            if (IdentifierToNDBNavaids.ContainsKey(waypointIdentifier))
            {
                points.AddRange(IdentifierToNDBNavaids[waypointIdentifier]);
            }
            if (IdentifierToVHFNavaids.ContainsKey(waypointIdentifier))
            {
                points.AddRange(IdentifierToVHFNavaids[waypointIdentifier]);
            }
            if (shouldIncludeTerminalPoints)
            {
                points.AddRange(TerminalPoints.Where(w => w.Identifier == waypointIdentifier));
            }
            return points;
        }

        /// <summary>
        /// Returns true if the point lies inside the rectangle provided as the 4 limits
        /// </summary>
        public static bool IsWithinLimits(IPoint point, double lowerLat, double rightLon, double upperLat, double leftLon)
        {
            // When the left edge is east of the right edge, the box is taken to cross the ±180
            // meridian and longitudes are shifted onto a continuous scale. Example: left 170,
            // right -170 gives adjusted left 350 and right 10, then right 370; point 175 maps to
            // 355, inside; point -175 gets an extra 360 and maps to 365, inside; point 0 maps to
            // 180, outside.
            int lonAdjust = 0;
            double adjustedLeftLon = leftLon;
            double adjustedRightLon = rightLon;
            if (leftLon > rightLon)
            {
                lonAdjust = 180;
                adjustedLeftLon = adjustedLeftLon + lonAdjust;
                adjustedRightLon = adjustedRightLon + lonAdjust;
                if (adjustedLeftLon > adjustedRightLon)
                {
                    adjustedRightLon = adjustedRightLon + 360;
                    if (point.Position.Longitude < 0)
                    {
                        lonAdjust = lonAdjust + 360;
                    }
                }
            }

            // All four bounds are inclusive, so a point exactly on an edge counts as inside.
            if (point.Position.Latitude >= lowerLat && point.Position.Latitude <= upperLat &&
                point.Position.Longitude + lonAdjust >= adjustedLeftLon && point.Position.Longitude + lonAdjust <= adjustedRightLon)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Returns the airway of each segment that starts or ends at the point, once per matching
        /// segment, so an airway meeting the point through two segments appears twice. The
        /// comparison is reference equality, because == on the interface type is not overloaded.
        /// </summary>
        public List<EAirway> GetAirwaysForNavaid(IPoint point)
        {
            var airways = new List<EAirway>();

            foreach (var segment in AirwaySegments)
            {
                if ((segment.From == point) || (segment.To == point))
                {
                    airways.Add(segment.Airway);
                }
            }
            return airways;
        }

        /// <summary>
        /// One pass over the segments fills both indexes. A point used as a From of several
        /// segments gets one list holding all of them, and likewise for To; a point that is only a
        /// From never appears in the target index.
        /// </summary>
        private void CreateAirwaySegmentsPoints(List<EAirwaySegment> airwaySegments, out Dictionary<IPoint, List<EAirwaySegment>> airwaySegmentsSourcePoints, out Dictionary<IPoint, List<EAirwaySegment>> airwaySegmentsTargetPoints)
        {
            Dictionary<IPoint, List<EAirwaySegment>> tSegmentWithTargetAs = new Dictionary<IPoint, List<EAirwaySegment>>();
            Dictionary<IPoint, List<EAirwaySegment>> tSegmentWithSourceAs = new Dictionary<IPoint, List<EAirwaySegment>>();
            foreach (var aSegment in airwaySegments)
            {
                if (!tSegmentWithSourceAs.ContainsKey(aSegment.From))
                {
                    tSegmentWithSourceAs.Add(aSegment.From, new List<EAirwaySegment>());
                }

                if (!tSegmentWithTargetAs.ContainsKey(aSegment.To))
                {
                    tSegmentWithTargetAs.Add(aSegment.To, new List<EAirwaySegment>());
                }
                tSegmentWithSourceAs[aSegment.From].Add(aSegment);
                tSegmentWithTargetAs[aSegment.To].Add(aSegment);
            }
            airwaySegmentsSourcePoints = tSegmentWithSourceAs;
            airwaySegmentsTargetPoints = tSegmentWithTargetAs;
        }

        /// <summary>
        /// Asks the reader for DCT segments of this type and flight level, then keeps those whose
        /// start and end points both lie inside the box. The filter is lazy and runs when the
        /// result is enumerated.
        /// </summary>
        public IEnumerable<DCTEdge> GetDCTSegmentsWithinLimits(DCTSegmentType dctEdgeType, int flightlevel, double lowerLatitude, double leftLongitude, double upperLat, double rightLongitude)
        {
            return m_SqlReader.LoadDCTSegments(dctEdgeType, flightlevel).Where(d => IsWithinLimits(d.From, lowerLatitude, rightLongitude, upperLat, leftLongitude) &&
                                  IsWithinLimits(d.To, lowerLatitude, rightLongitude, upperLat, leftLongitude));
        }

        /// <summary>
        /// Same as GetDCTSegmentsWithinLimits, but the candidates come from the reader's
        /// airport-specific query for the departure and destination identifiers.
        /// </summary>
        public IEnumerable<DCTEdge> GetAirportDCTSegmentsWithinLimits(DCTSegmentType dctEdgeType, int flightlevel, string departureAirportIdentifier, string destinationAirportIdentifier, double lowerLatitude, double leftLongitude, double upperLat, double rightLongitude)
        {
            return m_SqlReader.LoadAirportDCTSegments(dctEdgeType, flightlevel, departureAirportIdentifier, destinationAirportIdentifier).Where(d => IsWithinLimits(d.From, lowerLatitude, rightLongitude, upperLat, leftLongitude) &&
                                  IsWithinLimits(d.To, lowerLatitude, rightLongitude, upperLat, leftLongitude));
        }

        /// <summary>
        /// Returns the airport's SIDs, loading them from the reader on the first request for that
        /// identifier. Missed approaches can be added as extra SIDs, and names in noUseSids are
        /// removed. noUseSids maps a runway identifier to SID identifiers to exclude.
        /// </summary>
        public IEnumerable<ESIDSTAR> GetSIDListForAirport(IAirport airport, Dictionary<string, List<string>> noUseSids = null, bool includeMissedApproaches = false, string runwayIdentifier = "")
        {
            lock (m_AirportIdToSID_LockObject)
            {
                if (!AirportIdToSID.ContainsKey(airport.Identifier))
                {
                    AirportIdToSID.Add(airport.Identifier, m_SqlReader.LoadSIDList(airport));
                }

                // ToList makes a new list, so adding missed approaches or filtering below never
                // alters the cached sequence.
                var sids = AirportIdToSID[airport.Identifier].ToList() ?? new List<ESIDSTAR>();

                if (includeMissedApproaches)
                {
                    // Missed approaches are added before the exclusion filter, so noUseSids can
                    // remove them by approach identifier too.
                    var missedApproachSids = GetMissedApproachListForAirport(airport);
                    sids.AddRange(missedApproachSids);
                }

                if (noUseSids != null && noUseSids.Any() && sids.Any())
                {
                    var sidsToRemove = new List<string>();

                    foreach (var noUseSidList in noUseSids)
                    {
                        // With no runway given, every runway's exclusions apply. Example:
                        // noUseSids {"09": [ABC1A], "27": [XYZ2B]} removes only ABC1A for runway
                        // 09, and both for an empty runway.
                        if (string.IsNullOrEmpty(runwayIdentifier) || noUseSidList.Key == runwayIdentifier)
                        {
                            sidsToRemove.AddRange(noUseSidList.Value);
                        }
                    }

                    sids = sids.Where(s => !sidsToRemove.Contains(s.Identifier)).ToList();
                }

                return sids;
            } 
        }
        /// <summary>
        /// Turns each approach into a SID-like procedure holding only its missed approach parts.
        /// Each part is cloned and keeps just the points flagged as missed approach point or
        /// runway-as-waypoint. An approach with no missed approach parts still gives an entry with
        /// no parts.
        /// </summary>
        private IEnumerable<ESIDSTAR> GetMissedApproachListForAirport(IAirport airport)
        {
            var missedApproachSids = new List<ESIDSTAR>();
            var approaches = GetApproachListForAirport(airport);

            foreach (var approach in approaches)
            {
                // The new procedure keeps the approach's airport, identifiers and type, so it can
                // be matched and filtered like a SID.
                var missedApproachSID = new ESIDSTAR(approach.Airport, approach.Identifier, approach.Arinc424Identifier, (int)approach.Type);

                foreach (var part in approach.GetMissedApproachParts())
                {
                    var missedApproachSIDPart = part.Clone();
                    var points = new List<ESIDSTARPoint>();

                    foreach (var point in part.Path.Points)
                    {
                        if (point.IsMissedApproachPoint || point.IsRunwayAsWaypoint)
                        {
                            points.Add(point);
                        }
                    }

                    // The filtered path is attached to the cloned part rather than the original,
                    // so the cached approach keeps its full point list.
                    missedApproachSIDPart.Path = new ESIDSTARPath(missedApproachSIDPart, points);
                    missedApproachSID.AddPart(missedApproachSIDPart);
                }

                missedApproachSids.Add(missedApproachSID);
            }

            return missedApproachSids;
        }

        /// <summary>
        /// Same cache-on-first-request pattern as the SID lookup, keyed by airport identifier, with
        /// no filtering.
        /// </summary>
        public IEnumerable<ESIDSTAR> GetDepPointsForAirport(EAirport airport)
        {
            lock (m_AirportIdToDepPoints_LockObject)
            {
                if (!AirportIdToDepPoints.ContainsKey(airport.Identifier))
                {
                    AirportIdToDepPoints.Add(airport.Identifier, m_SqlReader.LoadDepPointsList(airport));
                }

                return AirportIdToDepPoints[airport.Identifier];
            }
        }

        /// <summary>
        /// Finds the airport in Airports by exact identifier with a linear search. An unknown
        /// identifier gives an empty list without touching the caches.
        /// </summary>
        public IEnumerable<ESIDSTAR> GetSIDListForAirport(string departureAirportICAO, Dictionary<string, List<string>> noUseSids = null, bool includeMissedApproaches = false, string runwayIdentifier = "")
        {
            var dep = Airports.FirstOrDefault(a => a.Identifier == departureAirportICAO);
            if (dep == null)
            {
                return new List<ESIDSTAR>();
            }
            return GetSIDListForAirport(dep, noUseSids, includeMissedApproaches, runwayIdentifier);
        }
        /// <summary>
        /// Identifier overload; an unknown airport gives an empty list.
        /// </summary>
        public IEnumerable<ESIDSTAR> GetDepPointsForAirport(string departureAirportICAO)
        {
            var dep = Airports.FirstOrDefault(a => a.Identifier == departureAirportICAO);
            if (dep == null)
            {
                return new List<ESIDSTAR>();
            }
            return GetDepPointsForAirport(dep);
        }

        /// <summary>
        /// Identifier overload; an unknown airport gives an empty list.
        /// </summary>
        public IEnumerable<ESIDSTAR> GetArrPointsForAirport(string destinationAirportICAO)
        {
            var dest = Airports.FirstOrDefault(a => a.Identifier == destinationAirportICAO);
            if (dest == null)
            {
                return new List<ESIDSTAR>();
            }
            return GetArrPointsForAirport(dest);
        }

        /// <summary>
        /// Caches the reader's arrival point list per airport identifier on first request and
        /// returns the cached sequence itself.
        /// </summary>
        public IEnumerable<ESIDSTAR> GetArrPointsForAirport(EAirport airport)
        {
            lock (m_AirportIdToArrPoints_LockObject)
            {
                if (!AirportIdToArrPoints.ContainsKey(airport.Identifier))
                {
                    AirportIdToArrPoints.Add(airport.Identifier, m_SqlReader.LoadArrPointsList(airport));
                }

                return AirportIdToArrPoints[airport.Identifier];
            }
        }

        /// <summary>
        /// Unlike the SID lookup, this returns the cached sequence directly or a lazy filter over
        /// it, with no copy. noUseStars maps runway identifiers to STAR identifiers to exclude,
        /// with the same runway rule as SIDs.
        /// </summary>
        public IEnumerable<ESIDSTAR> GetSTARListForAirport(IAirport airport, Dictionary<string, List<string>> noUseStars = null, string runwayIdentifier = "")
        {
            lock (m_AirportIdToSTAR_LockObject)
            {
                if (!AirportIdToSTAR.ContainsKey(airport.Identifier))
                {
                    AirportIdToSTAR.Add(airport.Identifier, m_SqlReader.LoadSTARList(airport));
                }

                if (noUseStars != null && noUseStars.Any() && AirportIdToSTAR[airport.Identifier] != null && AirportIdToSTAR[airport.Identifier].Any())
                {
                    var starsToRemove = new List<string>();

                    foreach (var noUseStarList in noUseStars)
                    {
                        if (string.IsNullOrEmpty(runwayIdentifier) || noUseStarList.Key == runwayIdentifier)
                        {
                            starsToRemove.AddRange(noUseStarList.Value);
                        }
                    }

                    // The Where is deferred, so the exclusion runs each time the caller enumerates
                    // the result, against the starsToRemove list captured here.
                    return AirportIdToSTAR[airport.Identifier].Where(s => !starsToRemove.Contains(s.Identifier));
                }

                return AirportIdToSTAR[airport.Identifier];
            }
        }

        /// <summary>
        /// Identifier overload; resolves the airport with a linear search and gives an empty list
        /// when it is unknown.
        /// </summary>
        public IEnumerable<ESIDSTAR> GetSTARListForAirport(string destinationAirportICAO,
            Dictionary<string, List<string>> noUseStars = null, string runwayIdentifier = "")
        {
            var dest = Airports.FirstOrDefault(a => a.Identifier == destinationAirportICAO);
            if (dest == null)
            {
                return new List<ESIDSTAR>();
            }
            return GetSTARListForAirport(dest, noUseStars, runwayIdentifier);
        }

        /// <summary>
        /// Caches approaches per airport identifier; GetMissedApproachListForAirport also reads
        /// from this cache.
        /// </summary>
        public IEnumerable<ESIDSTAR> GetApproachListForAirport(IAirport airport)
        {
            lock (m_AirportIdToApproach_LockObject)
            {
                if (!AirportIdToApproach.ContainsKey(airport.Identifier))
                {
                    AirportIdToApproach.Add(airport.Identifier, m_SqlReader.LoadApproachList(airport));
                }

                return AirportIdToApproach[airport.Identifier];
            }
        }

        /// <summary>
        /// Identifier overload; an unknown airport gives an empty list.
        /// </summary>
        public IEnumerable<ESIDSTAR> GetApproachListForAirport(string destinationAirportICAO)
        {
            var dest = Airports.FirstOrDefault(a => a.Identifier == destinationAirportICAO);
            if (dest == null)
            {
                return new List<ESIDSTAR>();
            }
            return GetApproachListForAirport(dest);
        }

        private string m_ProductionToolVersion;
        /// <summary>
        /// Returns the production tool version
        /// </summary>
        public string ProductionToolVersion()
        {
            // Asked from the reader once and then cached; a null or empty answer is not cached, so
            // the reader is queried again on the next call.
            if (string.IsNullOrEmpty(m_ProductionToolVersion))
            {
                m_ProductionToolVersion = m_SqlReader.GetProductionToolVersion();
            }
            return m_ProductionToolVersion;
        }

        /// <summary>
        /// Read from the reader on every access; the repository keeps no copy.
        /// </summary>
        public DateTime ValidFromDate
        {
            get { return m_SqlReader.ValidFromDate; }
        }

        public DateTime ValidToDate
        {
            get { return m_SqlReader.ValidToDate; }
        }
    }
}
