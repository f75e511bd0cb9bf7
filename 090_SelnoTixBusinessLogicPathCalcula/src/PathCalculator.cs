/*
 * Turns the start data's segments into a weighted waypoint network and reads the cheapest route
 * out of it. CreateRouteOptNetwork fills the node table, keyed by identifier plus formatted
 * position, and the edge table, keyed by segment id. CreateRouteOptSolution needs Initialize
 * first. It copies both tables into a fresh adjacency-list graph, runs one search per leg and
 * collects each leg's nodes in m_RouteNodes. GetRouteFromASPathResult maps those nodes back to
 * segments named after consecutive node pairs. When a track is forced, the search is repeated with
 * each track's entry point as an extra via, and the shortest result is kept. Both steps write into
 * the start data.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Legacy.AutorouteClasses;
using SelnoTix.Legacy.Navigation;
using ASGraphAdjacencyList = GraphAdjacencyList.Graph;
using SelnoTix.Legacy.NavItems;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.BusinessLogic.PathCalculator
{
    /// <summary>
    /// Builds a waypoint graph from autoroute segments and runs Dijkstra from ADEP through each via
    /// point to DEST. Instance state (nodes, edges, end-segment map) accumulates
    /// across calls, so one instance serves one route calculation.
    /// </summary>
    public class PathCalculator
    {
        private static readonly ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(PathCalculator));

        /// <summary>
        /// Only pre-sizes the lookup tables for large networks; the capacities change growth cost,
        /// not results.
        /// </summary>
        public PathCalculator()
        {
            m_RouteNodes = new List<Contracts.IVertex>();
            m_Nodes = new Dictionary<int, NodeInfo>(20000);
            m_NodeNames = new Dictionary<string, int>(20000);
            m_Edges = new Dictionary<int, EdgeInfo>(100000);
            m_EdgeNames = new Dictionary<string, int>(100000);
            m_ArrSegmentsNotSTAR = new Dictionary<string, clsAutoRouteSegment>();
            m_EndSegmentIdList = new Dictionary<string, int>();
        }

        /// <summary>
        /// Stores the track-forcing flags and marks the instance ready. CreateRouteOptSolution
        /// throws when this was not called, while CreateRouteOptNetwork does not check it. The
        /// flags are read on every pass of the solution loop.
        /// </summary>
        public void Initialize(bool forceRouteOnAUSOTSTrack, bool forceRouteOnPACOTSTrack)
        {
            ForceRouteOnAUSOTSTrack = forceRouteOnAUSOTSTrack;
            ForceRouteOnPACOTSTrack = forceRouteOnPACOTSTrack;
            m_IsInitialized = true;
        }

        public bool ForceRouteOnAUSOTSTrack { get; private set; }
        public bool ForceRouteOnPACOTSTrack { get; private set; }

        #region internal methods
        /// <summary>
        /// Must run before CreateRouteOptSolution, because the node and edge tables it fills are
        /// what that method copies into the graph. A null argument returns without change. Any
        /// failure is rethrown as a plain Exception carrying the full text of the original.
        /// </summary>
        public void CreateRouteOptNetwork(clsAutorouteStartData startData)
        {
            if (startData == null)
                return;

            // Cleared because CreateShortestPath appends its messages to RouteOptResult with +=;
            // text left over from an earlier run would otherwise lead the new error.
            startData.RouteOptResult = string.Empty;
            startData.RouteOptResultCode = string.Empty;

            // Collects one destination-bound segment per id. It is local to this call, whereas
            // m_EndSegmentIdList, which is filled alongside it, stays on the instance.
            Dictionary<string, clsAutoRouteSegment> endSegments = new Dictionary<string, clsAutoRouteSegment>();
            try
            {
                WriteToLog("Setting ADEPNode");

                // Added first so its id exists before any segment refers to it. AddRouteOptNode
                // appends "-ADEP" to the unique name, so this node does not merge with a waypoint
                // that shares the airport's identifier and position. Segments starting at the
                // airport are tied to it by the identifier test in the loop below.
                m_AdepNodeIdInt = AddRouteOptNode(new NodeInfo
                                                      {
                                                          Name = startData.ADEP.Id,
                                                          Position = startData.ADEP.Position,
                                                          NodeType = NodeType.Ades
                                                      });

                WriteToLog("Setting DESTNode");

                // The DEST node gets a "-DEST" suffix the same way; synthetic end segments are
                // later joined to it by its id, not by its name.
                m_DestNodeIdInt = AddRouteOptNode(new NodeInfo
                {
                    Name = startData.DEST.Id,
                    Position = startData.DEST.Position,
                    NodeType = NodeType.Dest
                });

                WriteToLog("Adding ARSegments from FromItemList (" + startData.FromItemList.Count + " items)");

                // Runs before the main loop because it adds ADEP-to-departure-point segments into
                // startData.AutoRouteSegments, and with PACOTS tracks in use also
                // departure-to-feeder segments. The loop below turns the entries of that
                // dictionary into edges.
                AddFromItemListToARSegments(startData);

                WriteToLog("ARSegments from FromItemList added");

                WriteToLog("Adding ARSegments from autorouteStartData.AutoRouteSegments.Values (" + startData.AutoRouteSegments.Values.Count + " items)");

                // Base for the distance budget: the direct great-circle distance from ADEP to DEST
                // or, when a FromItem is set, the distance going through it. For example, 1000
                // from ADEP to FromItem and 500 from there to DEST gives a base of 1500.
                double gcDistDepDest = startData.ADEP.Position.GCDistanceTo(startData.DEST.Position);
                if (startData.FromItem != null)
                {
                    gcDistDepDest = startData.ADEP.Position.GCDistanceTo(startData.FromItem.Position) + startData.FromItem.Position.GCDistanceTo(startData.DEST.Position);
                }

                // Adds MaxRouteDistFactor as a percentage of the base: a base of 1500 with a
                // factor of 20 gives 1500 + 1500 * 0.2 = 1800.
                var routeDist = gcDistDepDest + gcDistDepDest * (startData.MaxRouteDistFactor / 100d);

                int fromNodeId = 0;
                int toNodeId = 0;

                WriteToLog($"Number of ArrPoints: {startData.ArrPoints.Count}");
                WriteToLog($"Does ArrPoints exist: {startData.ArrPointsExists}");
                WriteToLog($"EndPosition: {startData.EndPosition.ToString(clsPosition.PositionFormats.MinutesAndDecimals)}");
                WriteToLog($"StarArrDist: {startData.StarArrDist}");
                WriteToLog($"ArrDist: {startData.ArrDist}");
                WriteToLog($"MaxRouteDistance: {routeDist}");
                WriteToLog($"startData.GCRouteDistanceBuffer: {startData.MaxRouteDistFactor}");

                // Every segment, including the departure segments added above, creates or reuses
                // its two nodes before any filtering. A segment that is later dropped by the
                // distance budget therefore still leaves its end nodes in the table.
                foreach (clsAutoRouteSegment segment in startData.AutoRouteSegments.Values)
                {
                    // A segment starting at the departure airport's id is tied to the ADEP node.
                    // Otherwise AddRouteOptNode returns the id of an existing node with the same
                    // identifier and formatted position, so shared waypoints merge. The NodeType
                    // chosen here counts only when the node is new, since a duplicate's NodeInfo
                    // is dropped.
                    fromNodeId = segment.FromPoint.Identifier == startData.ADEP.Id ? m_AdepNodeIdInt : AddRouteOptNode(new NodeInfo
                    {
                        Name = segment.FromPoint.Identifier,
                        Position = GetPosition(segment.FromPoint.Position),
                        NodeType = IsViaPoint(startData, segment.FromPoint) ? NodeType.Via : NodeType.Normal
                    });

                    // Mirror of the from-side: a segment ending at the destination's id is tied to
                    // the DEST node, which is how segments running straight into the airport reach
                    // it.
                    toNodeId = segment.ToPoint.Identifier == startData.DEST.Id ? m_DestNodeIdInt : AddRouteOptNode(new NodeInfo
                    {
                        Name = segment.ToPoint.Identifier,
                        Position = GetPosition(segment.ToPoint.Position),
                        NodeType = IsViaPoint(startData, segment.ToPoint) ? NodeType.Via : NodeType.Normal
                    });

                    // A distance of zero is treated as not yet calculated. Only then is CalcDist
                    // called on the segment, before its Dist is used as an edge weight.
                    if (Math.Abs(segment.Dist) < double.Epsilon)
                    {
                        GetDistanceCalculator(startData).CalcDist(segment, false);
                    }

                    // Segments of type ORG and ARR become edges without the distance-budget test
                    // that other types face. ORG segments join the "NAT-Tracks" edge group. With
                    // ForceUsingOTS their weight is set to 0, so the search favours them over any
                    // path with a positive cost.
                    if (segment.Type == ASType.ORG)
                    {
                        var dist = segment.Dist;
                        if (startData.ForceUsingOTS)
                        {
                            dist = 0;
                        }

                        WriteToLog("NAT-Tracks segment found: " + segment.Id);
                        // The group index is the group's position in startData.EdgeGroups, and the
                        // group is created on first use. EdgeGroupRelation maps the edge id to
                        // that index. The ContainsKey test keeps a reused edge id, returned for an
                        // already known segment name, from being added twice.
                        int edgeGroupIndex = AddRouteOptEdgeGroup(startData, "NAT-Tracks");
                        int edgeId = AddRouteOptEdge(segment.Id, fromNodeId, toNodeId, EdgeType.AutorouteARSegment, dist);
                        if (startData.EdgeGroupRelation.ContainsKey(edgeId) == false)
                        {
                            startData.EdgeGroupRelation.Add(edgeId, edgeGroupIndex);
                            WriteToLog("NAT-Tracks segment added to NAT-Tracks group");
                        }
                    }
                    else if (segment.Type == ASType.ARR)
                    {
                        // Arrival-route ARR segments are grouped under "ArrivalRoutes"; other ARR
                        // segments become plain edges, still exempt from the budget.
                        if (segment.IsArrivalRoute)
                        {
                            WriteToLog("ArrivalRoutes segment found: " + segment.Id);
                            int edgeGroupIndex = AddRouteOptEdgeGroup(startData, "ArrivalRoutes");
                            int edgeId = AddRouteOptEdge(segment.Id, fromNodeId, toNodeId, EdgeType.AutorouteARSegment, segment.Dist);
                            if (startData.EdgeGroupRelation.ContainsKey(edgeId) == false)
                            {
                                startData.EdgeGroupRelation.Add(edgeId, edgeGroupIndex);
                                WriteToLog("ArrivalRoutes segment added to ArrivalRoutes group");
                            }
                        }
                        else
                        {
                            AddRouteOptEdge(segment.Id, fromNodeId, toNodeId, EdgeType.AutorouteARSegment, segment.Dist);
                        }
                    }
                    else if (CalculateDistance(startData.ADEP.Position, segment.FromPoint.Position) + segment.Dist + CalculateDistance(segment.ToPoint.Position, startData.DEST.Position) <= routeDist)
                    {
                        AddRouteOptEdge(segment.Id, fromNodeId, toNodeId, EdgeType.ASSegment, segment.Dist);
                    }

                    // End detection runs for every segment, whether or not an edge was added for
                    // it. A match yields a synthetic segment from the segment's end point to DEST.
                    // The node id recorded for it in m_EndSegmentIdList is this segment's to-node,
                    // so the later DEST edge starts exactly where this segment ends.
                    if (IsEndSegment(startData, segment))
                    {
                        WriteToLog(string.Format("EndPoint segment found: {0}, toNodeId: {1}", segment.Id, toNodeId));

                        clsAutoRouteSegment endSegment = GetEndPointSegment(startData, segment);
                        // endSegments is checked first, so within one call each synthetic id is
                        // recorded once in both tables; only the first segment yielding a given
                        // synthetic id fixes the to-node stored for it.
                        if (endSegment != null && endSegments.ContainsKey(endSegment.Id) == false)
                        {
                            endSegments.Add(endSegment.Id, endSegment);
                            WriteToLog($"Added segment: {endSegment.Id} to endSegments");
                            m_EndSegmentIdList.Add(endSegment.Id, toNodeId);
                        }
                    }
                    else if (startData.ArrPointsExists && IsArrPointSegment(startData, segment) == false && CalculateDistance(segment.ToPoint.Position, startData.EndPosition) < startData.StarArrDist)
                    {
                        WriteToLog("Arrival segment (NOT STAR) found: " + segment.Id);

                        clsAutoRouteSegment endSegment = GetEndPointSegment(startData, segment);
                        if (endSegment != null && m_ArrSegmentsNotSTAR.ContainsKey(endSegment.Id) == false)
                        {
                            // Keyed by the synthetic segment's id, and later duplicates are
                            // ignored. Unlike endSegments, these get no edge to DEST in this
                            // method.
                            m_ArrSegmentsNotSTAR.Add(endSegment.Id, endSegment);
                        }
                    }
                }

                WriteToLog("ARSegments from autorouteStartData.AutoRouteSegments.Values added");
                WriteToLog("Adding ARSegments from EndSegments list");

                // Distances for all synthetic end segments are calculated together, before any of
                // them is used as an edge weight below.
                GetDistanceCalculator(startData).CalcDist(endSegments, false);

                foreach (clsAutoRouteSegment segment in endSegments.Values)
                {
                    WriteToLog($"EndSegment: {segment.Id}");
                    // Registered in startData.AutoRouteSegments because GetRouteFromASPathResult
                    // looks segments up there by name to add the final leg into DEST. An id
                    // already present keeps its existing entry.
                    if (startData.AutoRouteSegments.ContainsKey(segment.Id) == false)
                    {
                        startData.AutoRouteSegments.Add(segment.Id, segment);
                    }

                    // Prefers the to-node recorded when the end segment was found; if none was
                    // recorded, AddRouteOptNode finds or creates a Normal node from the segment's
                    // start point.
                    fromNodeId = GetFromNodeIdFromEndSegment(segment);

                    // The edge always ends at the DEST node id. If an edge with this id already
                    // exists, AddRouteOptEdge returns it unchanged, so a same-named edge added
                    // earlier keeps its own ends and weight.
                    AddRouteOptEdge(segment.Id, fromNodeId, m_DestNodeIdInt, EdgeType.ASSegment, segment.Dist);
                }

                WriteToLog("ARSegments from EndSegments list added");
            }
            catch (Exception exc)
            {
                throw new Exception(exc.ToString());
            }
        }

        private static DistanceCalculator GetDistanceCalculator(clsAutorouteStartData startData)
        {
            return DistanceCalculator.GetDistanceCalculator(startData);
        }

        /// <summary>
        /// Copies latitude and longitude into a clsPosition, the type GetUniqueNodeId formats. Node
        /// keys built from segment points and from via points (which are built the same way)
        /// therefore compare alike.
        /// </summary>
        private clsPosition GetPosition(ISphericalCoordinate coordinate)
        {
            return new clsPosition(coordinate.Latitude, coordinate.Longitude);
        }

        private int GetFromNodeIdFromEndSegment(clsAutoRouteSegment segment)
        {
            if (m_EndSegmentIdList.ContainsKey(segment.Id))
            {
                return m_EndSegmentIdList[segment.Id];
            }

            return AddRouteOptNode(new NodeInfo
                                       {
                                           Name = segment.FromPoint.Identifier,
                                           Position = GetPosition(segment.FromPoint.Position),
                                           NodeType = NodeType.Normal
                                       });
        }


        /// <summary>
        /// Needs Initialize and a prior CreateRouteOptNetwork, and builds a new graph from the node
        /// and edge tables on each call. Each pass of the loop searches once with the current via
        /// list and keeps the route. The first failed pass returns an incomplete route at once,
        /// without the routes of earlier passes. When several passes succeed, the shortest by
        /// CalculateRouteDistance is returned.
        /// </summary>
        public clsRoute CreateRouteOptSolution(clsAutorouteStartData startData)
        {
            if (!m_IsInitialized)
                throw new Exception("PathCalculator not initialized");

            clsRoute route = null;

            try
            {
                var resultList = new List<clsRoute>();
                // Baseline via count. The removals below drop the last item only when the list is
                // longer than this, so items supplied by the caller are not removed here.
                int startViaCount = startData.ViaList.Count;

                m_Graph = new ASGraphAdjacencyList();

                WriteToLog("Setting RouteOptNetworkData (Graph)");

                // Copies the accumulated nodes and edges into m_Graph once. Every pass reuses that
                // graph; only the via list changes between passes.
                SetRouteOptNetworkData(startData, m_Graph);

                int tryAUSIndex = 0;
                int tryPAIndex = 0;
                do
                {
                    // First pass only: with AUSOTS forcing on, the first AUSOTS track's start
                    // point is appended as a via. A null track, or one without points, adds
                    // nothing.
                    if (ForceRouteOnAUSOTSTrack && tryAUSIndex == 0 && startData.AUSOTSList.Any())
                    {
                        WriteToLog("ForceRouteOnAUSOTSTrack is true - Adding ViaItem");
                        var ausotsData = startData.AUSOTSList[tryAUSIndex];
                        if (ausotsData != null && ausotsData.AUSOTSPoints.Any())
                        {
                            IPoint viaItem = ausotsData.StartPoint;
                            startData.ViaList.Add(viaItem);
                            WriteToLog("ViaItem: " + viaItem.Identifier + " added");
                        }
                    }

                    // First pass only: when forcing PACOTS and an MNPS track exists, index 0 of
                    // the MNPS-only list supplies the via.
                    if (ForceRouteOnPACOTSTrack && tryPAIndex == 0)
                    {
                        if (startData.PACOTSSRSList.Any(p => p != null && p.IsMNPSTrack))
                        {
                            TryAddPacotsViaPoint(startData, tryPAIndex);
                        }
                    }


                    WriteToLog("Creating shortest path (Graph)");

                    // m_RouteNodes is cleared before each attempt, so each attempt starts with no
                    // nodes.
                    m_RouteNodes.Clear();
                    // A pass succeeds only when every leg was found and the collected nodes number
                    // more than one.
                    if (CreateShortestPath(startData, m_Graph) && m_RouteNodes != null && m_RouteNodes.Count > 1)
                    {
                        WriteToLog("Getting route from result (Graph)");
                        route = GetRouteFromASPathResult(startData);
                        resultList.Add(route);
                    }
                    else
                    {
                        WriteToLog("CreateShortestPath did not result in a route");
                        // ErrorString carries the text that CreateShortestPath left in
                        // RouteOptResult for the failed leg.
                        route = new clsRoute
                                              {
                                                  Complete = false,
                                                  ErrorString = startData.RouteOptResult
                                              };
                        resultList.Add(route);
                        return route;
                    }

                    // Moves to the next AUSOTS track while one remains and reruns with its start
                    // point in place of the previously added via. Example: with three tracks the
                    // passes use indexes 0, 1 and 2; after the third, the count test fails and
                    // control falls through to the PACOTS steps. A next track without points adds
                    // no via and also falls through.
                    if (ForceRouteOnAUSOTSTrack && startData.AUSOTSList.Any() && startData.AUSOTSList.Count > tryAUSIndex + 1)
                    {
                        WriteToLog("ForceRouteOnAUSOTSTrack is true - First route found - Removing old ViaItem and Adding new ViaItem");
                        tryAUSIndex++;

                        if (startData.ViaList.Count > startViaCount)
                            startData.ViaList.RemoveAt(startData.ViaList.Count - 1);

                        var ausotsData = startData.AUSOTSList[tryAUSIndex];
                        if (ausotsData != null && ausotsData.AUSOTSPoints.Any())
                        {
                            IPoint viaItem = ausotsData.StartPoint;
                            startData.ViaList.Add(viaItem);
                            WriteToLog("ForceRouteOnAUSOTSTrack is true - First route found - Creating another route");

                            // continue skips the PACOTS advance, so PACOTS indexes move on only
                            // after the AUSOTS tracks are used up.
                            continue;
                        }
                    }

                    // Without PACOTS forcing, the loop runs one pass, or one per AUSOTS track.
                    if (ForceRouteOnPACOTSTrack == false)
                        break;

                    tryPAIndex++;

                    // TryAddPacotsViaPoint returns false past the end of the MNPS tracks, which
                    // ends the loop.
                    if (startData.PACOTSSRSList.Any(p => p != null && p.IsMNPSTrack) == false)
                        break;

                    WriteToLog("ForceRouteOnPACOTSTrack is true - First route found - Removing old ViaItem and Adding new ViaItem");

                    if (startData.ViaList.Count > startViaCount)
                        startData.ViaList.RemoveAt(startData.ViaList.Count - 1);

                    // Example: with two MNPS tracks, passes use indexes 0 and 1; index 2 fails
                    // TryAddPacotsViaPoint's count test and ends the loop.
                    if (TryAddPacotsViaPoint(startData, tryPAIndex) == false)
                        break;
                } while (true);

                // A single success is already held in route and gets no distance calculation here.
                // With several, MinValue starts at -1 as a none-yet marker: the first route is
                // taken outright, and a later one replaces it only when strictly shorter, so ties
                // keep the earlier pass.
                if (resultList.Count > 1)
                {
                    double MinValue = -1;
                    WriteToLog("More than one route is found. Calculating shortest");
                    foreach (var item in resultList)
                    {
                        CalculateRouteDistance(startData, item);
                        if ((Math.Abs(MinValue + 1) < double.Epsilon || item.RouteDistance < MinValue))
                        {
                            route = item;
                            MinValue = item.RouteDistance;
                        }
                    }
                }
            }
            catch (Exception exc)
            {
                throw new Exception(exc.ToString());
            }

            return route;
        }

        /// <summary>
        /// The index counts only non-null MNPS tracks, in list order. Returns false for a null or
        /// empty list or for an index past the MNPS tracks. Returns true even when the chosen track
        /// has no SRS points and nothing is added.
        /// </summary>
        private bool TryAddPacotsViaPoint(clsAutorouteStartData startData, int index)
        {
            if (startData == null || startData.PACOTSSRSList == null || startData.PACOTSSRSList.Any() == false)
                return false;

            var pacotsSRSList = startData.PACOTSSRSList.Where(p => p != null && p.IsMNPSTrack).ToList();
            if (pacotsSRSList.Count <= index)
                return false;

            WriteToLog("ForceRouteOnPACOTSTrack is true - Adding ViaItem");
            var srsData = pacotsSRSList[index];
            if (srsData != null && srsData.SRSPoints.Any())
            {
                IPoint viaItem = srsData.SRSPoints.First().Point;
                startData.ViaList.Add(viaItem);
                WriteToLog("ViaItem: " + viaItem.Identifier + " added");
            }

            return true;
        }

        /// <summary>
        /// Recomputes a route's length point to point instead of summing stored segment distances.
        /// Each leg runs from the previous leg's end point to the next segment's ToPoint, starting
        /// from a point built for ADEP. Legs are measured with the calculator for the start data's
        /// method and flight levels. Example: RouteStart ending at A, then RouteSegments ending at
        /// B and DEST, gives ADEP-A + A-B + B-DEST. With both lists empty the distance is 0.
        /// </summary>
        public static void CalculateRouteDistance(clsAutorouteStartData autorouteStartData, clsRoute route)
        {
            double routeDistance = 0F;
            clsAutoRouteSegment segment = null;

            try
            {
                if (route.RouteStart != null && route.RouteStart.Any())
                {
                    var point = GetPoint(autorouteStartData.ADEP);
                    // A zero-length ADEP-to-ADEP segment whose only use is to provide the chain's
                    // first ToPoint.
                    segment = new clsAutoRouteSegment(
                        point,
                        point,
                        0,
                        autorouteStartData.CalcMethod,
                        autorouteStartData.Flightlevel,
                        autorouteStartData.ATCFlightlevel,
                        ASType.ASt);

                    for (int i = 0; i <= route.RouteStart.Count - 1; i++)
                    {
                        segment = new clsAutoRouteSegment(
                            segment.ToPoint,
                            route.RouteStart[i].ToPoint,
                            0,
                            autorouteStartData.CalcMethod,
                            autorouteStartData.Flightlevel,
                            autorouteStartData.ATCFlightlevel,
                            ASType.ASt);
                        GetDistanceCalculator(autorouteStartData).CalcDist(segment, false);
                        routeDistance += segment.Dist;
                    }
                }

                if (route.RouteSegments != null && route.RouteSegments.Any())
                {
                    // RouteSegments continue from where RouteStart ended; the chain restarts at
                    // ADEP only when RouteStart was empty.
                    if (segment == null)
                    {
                        var point = GetPoint(autorouteStartData.ADEP);
                        segment = new clsAutoRouteSegment(
                            point,
                            point,
                            0,
                            autorouteStartData.CalcMethod,
                            autorouteStartData.Flightlevel,
                            autorouteStartData.ATCFlightlevel,
                            ASType.ASt);
                    }

                    for (int i = 0; i <= route.RouteSegments.Count - 1; i++)
                    {
                        segment = new clsAutoRouteSegment(
                                segment.ToPoint,
                                route.RouteSegments[i].ToPoint, 0,
                                autorouteStartData.CalcMethod,
                                autorouteStartData.Flightlevel,
                                autorouteStartData.ATCFlightlevel,
                                ASType.ASt);
                        GetDistanceCalculator(autorouteStartData).CalcDist(segment, false);
                        routeDistance += segment.Dist;
                    }
                }

                route.RouteDistance = routeDistance;
            }
            catch (Exception exc)
            {
                throw new Exception(exc.ToString());
            }
        }

        /// <summary>
        /// Makes a point for the airport with a negative identifier from GetPointCounter. The
        /// airport id must have at least two characters, because its first two are taken with
        /// Substring, which throws on a shorter string.
        /// </summary>
        private static IPoint GetPoint(clsAPT airport)
        {
            return new EPoint(GetPointCounter(), airport.Position.Latitude, airport.Position.Longitude, airport.FIR, airport.FIR, airport.Id, airport.Id.Substring(0, 2), airport.var.ToString(), "", airport.Name);
        }

        private static int PointCounter = 1;
        /// <summary>
        /// Returns the negated counter and then advances it: the first call gives -1, the next -2.
        /// The counter is static, so the sequence runs across all instances.
        /// </summary>
        private static int GetPointCounter()
        {
            int parsedNum = -PointCounter;
            PointCounter++;

            return parsedNum;
        }

        #endregion

        #region private region

        private void TestGraphConsistency(ASGraphAdjacencyList graph)
        {
        }

        private void PrintConnectingEdges(EdgeInfo edge, List<EdgeInfo> connectingEdgeList)
        {
        }

        /// <summary>
        /// Walks m_RouteNodes, which holds all legs back to back, pairing each node with the one
        /// before it. For each pair it adds the segment named "previousName-nodeName" from
        /// startData.AutoRouteSegments; a pair with no such segment adds nothing. Where one leg
        /// ends at a via and the next starts there, the via appears twice in a row and forms a pair
        /// with itself. Returns null only when m_RouteNodes is empty.
        /// </summary>
        private clsRoute GetRouteFromASPathResult(clsAutorouteStartData autorouteStartData)
        {
            clsRoute route = null;

            bool firstSegment = true;
            String previousToNodeUniqueName = "";
            clsPosition previousToNodePosition = null;
            NodeInfo previousNode = null;

            WriteToLog("Start getting route from ShortestPathCalculator result.");

            if (m_RouteNodes.Count > 0)
            {
                foreach (Contracts.IVertex node in m_RouteNodes)
                {
                    if (m_Nodes.ContainsKey(node.Identifier) == false)
                    {
                        WriteToLog("Node returned from ShortestPath calculator not found in the Nodes collection");
                        throw new Exception("Node returned from ShortestPath calculator not found in the Nodes collection");
                    }

                    var nodeInfo = m_Nodes[node.Identifier];

                    // The route is created at the first node, either empty or seeded with the
                    // StartRoute's segments. In the seeded case the search result continues from
                    // the StartRoute's last point.
                    if (firstSegment)
                    {
                        if (autorouteStartData.StartRoute == null)
                        {
                            route = new clsRoute(autorouteStartData.ADEP, new List<clsAutoRouteSegment>(), autorouteStartData.DEST);
                            previousToNodeUniqueName = "";
                            previousToNodePosition = null;
                        }
                        else
                        {
                            route = new clsRoute(autorouteStartData.ADEP, autorouteStartData.StartRoute.RouteSegments, autorouteStartData.DEST);
                            clsAutoRouteSegment startRouteSegment = autorouteStartData.StartRoute.GetLastSegment();
                            previousToNodeUniqueName = startRouteSegment.ToPoint.Identifier;
                            previousToNodePosition = GetPosition(startRouteSegment.ToPoint.Position);
                        }

                        firstSegment = false;
                    }

                    DateTime time = DateTime.Now;

                    bool addSegment = true;

                    // With a StartRoute, no segment is added for a pair ending at the ADEP node,
                    // at the DEST node or at the node where the StartRoute ends. previousNode
                    // still moves on to the skipped node, so the pair after it is looked up
                    // normally.
                    if (autorouteStartData.StartRoute != null && node.Identifier == m_AdepNodeIdInt)
                    {
                        WriteToLog("FromNodeId = ADEPNodeIdInt - Segment should not be added to route");
                        addSegment = false;
                    }

                    if (autorouteStartData.StartRoute != null && node.Identifier == m_DestNodeIdInt)
                    {
                        WriteToLog("ToNodeId = DESTNodeIdInt - Segment should not be added to route");
                        addSegment = false;
                    }

                    // The StartRoute's end point, unless it is the destination, must exist as a
                    // node under its plain unique name; otherwise the m_NodeNames lookup throws.
                    if (autorouteStartData.StartRoute != null)
                    {
                        WriteToLog("Getting UniqueNodeId for " + previousToNodeUniqueName + "(" + previousToNodePosition.ToString() + ")");
                        WriteToLog("UniqueNodeId for " + previousToNodeUniqueName + "(" + previousToNodePosition.ToString() + ") = " + GetUniqueNodeId(previousToNodeUniqueName, previousToNodePosition));

                        // A start route that ends at the destination ends at its node, whose unique
                        // name carries "-DEST" (AddRouteOptNode).
                        var previousToNodeId = previousToNodeUniqueName == autorouteStartData.DEST.Id ? m_DestNodeIdInt : m_NodeNames[GetUniqueNodeId(previousToNodeUniqueName, previousToNodePosition)];
                        if (node.Identifier == previousToNodeId)
                        {
                            addSegment = false;
                        }
                    }

                    if (addSegment && previousNode != null)
                    {
                        WriteToLog($"Getting AutorouteSegment from nodes: {previousNode.Identifier} and {node.Identifier}");

                        // Segment names use the nodes' plain identifiers, not their unique names,
                        // so the "-ADEP" and "-DEST" suffixes do not enter the lookup key.
                        var toNodeName = m_Nodes[node.Identifier].Name;
                        var segmentName = $"{previousNode.Name}-{toNodeName}";
                        clsAutoRouteSegment autoRouteSegment = null;

                        try
                        {
                            if (autorouteStartData.AutoRouteSegments.ContainsKey(segmentName))
                            {
                                autoRouteSegment = autorouteStartData.AutoRouteSegments[segmentName];

                                WriteToLog($"Adding autoroute segment: {autoRouteSegment.Id} to route");

                                route.AddSegment(autoRouteSegment);
                            }
                        }
                        catch (Exception exc)
                        {
                            throw exc; 
                        }
                    }

                    previousNode = nodeInfo;
                }

                // Set once all nodes are walked, even if some pairs found no segment.
                route.Complete = true;
            }

            return route;
        }

        /// <summary>
        /// Runs one search per leg: ADEP to the first via, via to via, and the last via, or ADEP
        /// when there are none, to DEST. Each leg adds its nodes to m_RouteNodes. A via is found
        /// only if some segment endpoint has exactly its identifier and formatted position. Because
        /// the airport nodes carry suffixes, a via naming ADEP or DEST is found only through such a
        /// plain node. Failures append a message to RouteOptResult and return false.
        /// </summary>
        private bool CreateShortestPath(clsAutorouteStartData autorouteStartData, ASGraphAdjacencyList graph)
        {
            bool success = false;
            List<IPoint> sortedViaList = new List<IPoint>();
            try
            {
                WriteToLog("Creating shortest path");

                DateTime startTime = DateTime.Now;
                if (graph == null)
                {
                    WriteToLog("graph is nothing");
                    throw new Exception("Error creating shortest path - graph (ASGraph) object reference not set to an instance of an object");
                }

                WriteToLog("graph (Graph): " + graph.ToString());
                if (m_Nodes.Count <= 1)
                {
                    WriteToLog("Nodes.Count less than 2");
                    throw new Exception("Error creating shortest path - Nodes.Count must be larger than 1");
                }

                var sourceNodeId = m_AdepNodeIdInt;
                NodeInfo sourceNode = m_Nodes[sourceNodeId];

                WriteToLog("Ordering Via items by Accum Dist");
                
                // Vias are searched in the order ViaCalculator.OrderViaListByAccumDist returns,
                // not in ViaList order.
                sortedViaList = ViaCalculator.OrderViaListByAccumDist(autorouteStartData, autorouteStartData.ViaList);

                WriteToLog("Number of Via items: " + sortedViaList.Count);

                var sinkNodeId = 0;
                NodeInfo sinkNode = null;

                foreach (IPoint via in sortedViaList)
                {
                    // Built the same way as node positions in GetPosition, so the formatted text
                    // matches a node's when the coordinates are equal.
                    var pos = new clsPosition(via.Position.Latitude, via.Position.Longitude);
                    WriteToLog("Setting SinkNode (" + via.Id + " - " + pos.ToString() + ")");
                    WriteToLog("Getting UniqueNodeName");
                    var uniqueNodeName = GetUniqueNodeId(via.Identifier, pos);
                    WriteToLog("Getting Node index from UniqueNodeName: " + uniqueNodeName);
                    // -1 means no node with that name exists.
                    sinkNodeId = GetRouteOptNodeIndex(uniqueNodeName);
                    WriteToLog("SinkNode index: " + sinkNodeId);
                    if (sinkNodeId >= 0)
                    {
                        sinkNode = m_Nodes[sinkNodeId];
                    }
                    else
                    {
                        autorouteStartData.RouteOptResult += string.Format("Could not create shortest path - The point: {0} couldn't be reached", uniqueNodeName);
                        return false;
                    }
                    if (CreateShortestPath(autorouteStartData, sourceNode, sinkNode, graph))
                    {
                        // m_RouteNodes holds every leg so far, so this count check only catches an
                        // empty first leg; an unreachable sink has failed in the leg itself.
                        if (m_RouteNodes.Count <= 1)
                        {
                            autorouteStartData.RouteOptResult += string.Format("{0}Route from {1} to {2} could not be generated", Environment.NewLine, sourceNode.UniqueName, sinkNode.UniqueName);
                            return false;
                        }
                        // The next leg starts where this one ended.
                        sourceNode = sinkNode;
                    }
                    else
                    {
                        autorouteStartData.RouteOptResult += string.Format("{0}Route from {1} to {2} could not be generated", Environment.NewLine, sourceNode.UniqueName, sinkNode.UniqueName);
                        return false;
                    }
                }

                sinkNodeId = m_DestNodeIdInt;

                sinkNode = m_Nodes[sinkNodeId];

                if (CreateShortestPath(autorouteStartData, sourceNode, sinkNode, graph))
                {
                    if (m_RouteNodes.Count <= 1)
                    {
                        autorouteStartData.RouteOptResult += string.Format("{0}Route from {1} to {2} could not be generated", Environment.NewLine, sourceNode.UniqueName, sinkNode.UniqueName);
                        return false;
                    }
                    sourceNode = sinkNode;
                    success = true;
                }
                else
                {
                    autorouteStartData.RouteOptResult += string.Format("{0}Route from {1} to {2} could not be generated", Environment.NewLine, sourceNode.UniqueName, sinkNode.UniqueName);
                    return false;
                }

                DateTime stopTime = DateTime.Now;
            }
            catch (Exception exc)
            {
                throw new Exception(exc.ToString());
            }
            return success;
        }

        /// <summary>
        /// Runs a full search from sourceNode over the whole graph for each leg and takes the path
        /// to sinkNode. A failure inside Run is only logged. pathCal is null afterwards only when
        /// the constructor threw, so after a failed Run the path query still runs and the
        /// first-node check decides the result. On an unreachable sink, RouteOptResult is
        /// overwritten, and the caller then appends its own message.
        /// </summary>
        private bool CreateShortestPath(clsAutorouteStartData autorouteStartData, NodeInfo sourceNode, NodeInfo sinkNode, ASGraphAdjacencyList graph)
        {
            var success = false;
            try
            {
                WriteToLog("Creating shortest path");

                var startTime = DateTime.Now;
                if (graph == null)
                {
                    WriteToLog("graph is nothing");
                    throw new Exception("Error creating shortest path - graph (ASGraph) object reference not set to an instance of an object");
                }

                WriteToLog("graph (Graph): " + graph.ToString());

                if (m_Nodes.Count <= 1)
                {
                    WriteToLog("Nodes.Count less than 2");
                    throw new Exception("Error creating shortest path - Nodes.Count must be larger than 1");
                }

                if (sourceNode == null)
                {
                    WriteToLog("SourceNode is null");
                    throw new Exception("Error creating shortest path - SourceNode is null");
                }

                WriteToLog("SourceNode: " + sourceNode.UniqueName);

                if (sinkNode == null)
                {
                    WriteToLog("SinkNode is null");
                    throw new Exception("Error creating shortest path - SinkNode is null");
                }

                WriteToLog("SinkNode: " + sinkNode.UniqueName);

                Implementation.Dijkstra pathCal = null;
                try
                {
                    pathCal = new Implementation.Dijkstra(graph);
                    pathCal.Run(sourceNode);
                } catch (Exception ex)
                {
                    WriteToLog($"Path calculation failed: {ex.ToString()}");
                }

                if (pathCal == null)
                {
                    WriteToLog("graph is nothing");
                    throw new Exception("Error creating shortest path - graph (ASGraph) object reference not set to an instance of an object");
                }

                var shortestPathList = pathCal.GetShortestPathListTo(sinkNode);

                // A sink that was never reached comes back alone, not from the source.
                if (shortestPathList == null || !shortestPathList.Any() || shortestPathList[0] != sourceNode)
                {
                    autorouteStartData.RouteOptResult = "The sink node is unreachable from the source node";
                    return false;
                }

                WriteToLog($"Calculated route has {shortestPathList.Count} nodes");

                // Each leg's list includes both of its ends, so consecutive legs repeat their
                // shared node.
                m_RouteNodes.AddRange(shortestPathList);

                success = true;
                var stopTime = DateTime.Now;
                WriteToLog($"Route calculation finished: {(stopTime - startTime).TotalMilliseconds} ms");
            }
            catch (Exception exc)
            {
                throw new Exception(exc.ToString());
            }
            return success;
        }
        #endregion

        #region Creating the graph

        /// <summary>
        /// Adds every node as a vertex and then every edge with its weight. Because vertices come
        /// first, each edge's From and To are already in the graph when the edge is added. An edge
        /// the graph rejects is logged and left out, so the search cannot use it.
        /// </summary>
        private void SetRouteOptNetworkData(clsAutorouteStartData autorouteStartData, ASGraphAdjacencyList graph)
        {
            try
            {
                //RoutOptNetworkData content:
                //Nodes
                //Edges
                //EdgeCosts

                WriteToLog("Generating RouteOptNetworkData content");

                WriteToLog("Creating nodes");
                DateTime startTime = System.DateTime.Now;
                DateTime stopTime;

                foreach (var node in m_Nodes.Values)
                {
                    graph.AddVertex(node);
                }

                stopTime = System.DateTime.Now;
                WriteToLog(m_Nodes.Count + " nodes created: " + (stopTime - startTime).TotalMilliseconds + " ms");

                WriteToLog("Creating edges and cost array");
                startTime = DateTime.Now;
                foreach (EdgeInfo edge in m_Edges.Values)
                {
                    var v1 = edge.From;
                    var v2 = edge.To;
                    var w = edge.Weight;

                    try
                    {
                        graph.AddEdge(v1, v2, w);
                    }
                    catch (Exception exc)
                    {
                        WriteToLog($"Error adding edge to graph: {exc.ToString()}");
                    }
                }

                stopTime = DateTime.Now;
                WriteToLog(m_Edges.Count + " edges and cost array created: " + (stopTime - startTime).TotalMilliseconds + " ms");

                WriteToLog("RouteOptNetworkData set");
            }
            catch (Exception exc)
            {
                throw new Exception(exc.ToString());
            }
        }

        /// <summary>
        /// The unique name is identifier, dash and formatted position, plus "-ADEP" or "-DEST" for
        /// the airport nodes. A new name stores this node under its own identifier. A known name
        /// returns the stored node's id and drops the argument, so its type and other properties do
        /// not replace the stored ones. Example: two segments ending at the same waypoint and
        /// position share one node.
        /// </summary>
        private int AddRouteOptNode(NodeInfo node)
        {
            var nodeIdInt = 0;
            try
            {
                var uniqueNodeName = GetUniqueNodeId(node.Name, node.Position);
                WriteToLog($"Adding node with unique name: {uniqueNodeName}, identifier: {node.Identifier}");
                if (node.NodeType == NodeType.Ades)
                {
                    uniqueNodeName += "-ADEP";
                }
                if (node.NodeType == NodeType.Dest)
                {
                    uniqueNodeName += "-DEST";
                }

                node.UniqueName = uniqueNodeName;

                nodeIdInt = node.Identifier;
                if (m_NodeNames.ContainsKey(uniqueNodeName))
                {
                    nodeIdInt = m_NodeNames[uniqueNodeName];
                }
                else
                {
                    m_NodeNames.Add(uniqueNodeName, nodeIdInt);
                    m_Nodes.Add(nodeIdInt, node);
                }
            }
            catch (Exception exc)
            {
                throw new Exception(exc.ToString());
            }
            return nodeIdInt;
        }

        /// <summary>
        /// Returns -1 when the name is unknown; callers test for a negative value.
        /// </summary>
        private int GetRouteOptNodeIndex(String uniqueNodeName)
        {
            var nodeIdInt = -1;
            try
            {
                if (m_NodeNames.ContainsKey(uniqueNodeName))
                {
                    nodeIdInt = m_NodeNames[uniqueNodeName];
                }
            }
            catch (Exception exc)
            {
                throw new Exception(exc.ToString());
            }
            return nodeIdInt;
        }

        /// <summary>
        /// The key format is "{id}-{position}", using clsPosition's default ToString. The same
        /// identifier at positions that format differently therefore gives separate nodes. A null
        /// position throws, and the error is rethrown wrapped.
        /// </summary>
        private string GetUniqueNodeId(string id, clsPosition position)
        {
            StringBuilder sb = new StringBuilder();

            try
            {
                sb.AppendFormat("{0}-{1}", id, position.ToString());
            }
            catch (Exception exc)
            {
                throw new Exception(exc.ToString());
            }

            return sb.ToString();
        }

        /// <summary>
        /// Depends on m_AdepNodeIdInt being set, since the ADEP point built here carries that id.
        /// For each departure point, a Normal node is created and an ADEP-to-point segment is
        /// collected if its id is new both to startData.AutoRouteSegments and to this batch. The
        /// batch gets distances and is added after any PACOTS connection segments.
        /// </summary>
        private void AddFromItemListToARSegments(clsAutorouteStartData autorouteStartData)
        {
            Dictionary<string, clsAutoRouteSegment> tempArSegments = new Dictionary<string, clsAutoRouteSegment>();

            try
            {
                foreach (AutorouteDeparturePoint autorouteDeparturePoint in autorouteStartData.FromItemList)
                {
                    // Created as Normal before the segment loop. Since AddRouteOptNode keeps the
                    // first node for a unique name, a departure point that is also a via stays
                    // Normal.
                    var fromNodeId = AddRouteOptNode(new NodeInfo
                    {
                        Name = autorouteDeparturePoint.Point.Identifier,
                        Position = autorouteDeparturePoint.Position,
                        NodeType = NodeType.Normal
                    });

                    var autoRouteSegment = new clsAutoRouteSegment(GetAirportPoint(m_AdepNodeIdInt, autorouteStartData.ADEP), autorouteDeparturePoint.Point, autorouteStartData.CalcMethod, autorouteStartData.Flightlevel, autorouteStartData.ATCFlightlevel, ASType.ASt);
                    if (autorouteStartData.AutoRouteSegments.ContainsKey(autoRouteSegment.Id) == false && !tempArSegments.ContainsKey(autoRouteSegment.Id))
                    {
                        WriteToLog($"Adding FromItemList Segment: {autoRouteSegment.Id} - fromItem: {autorouteDeparturePoint.Point.Identifier} - nodeId: {fromNodeId}");
                        tempArSegments.Add(autoRouteSegment.Id, autoRouteSegment);
                    }
                }

                if (autorouteStartData.UsePACOTSTracks)
                {
                    AddPacotsDepartureRouteSegments(autorouteStartData);
                }

                // calculate the distance betweem the artificial waypoint created from the data of the origin (lat, long, fl) and N more are the next waypoints in the path
                CalculateDistanceAndAddSegments(autorouteStartData, tempArSegments);
            }
            catch (Exception exc)
            {
                throw new Exception(exc.ToString());
            }
        }

        /// <summary>
        /// Calculates distances for the whole batch in one call, then adds only ids not already in
        /// startData.AutoRouteSegments, so an existing entry is not replaced. Null input does
        /// nothing.
        /// </summary>
        private void CalculateDistanceAndAddSegments(clsAutorouteStartData autorouteStartData, Dictionary<string, clsAutoRouteSegment> tempArSegments)
        {
            if (autorouteStartData == null || tempArSegments == null)
            {
                return;
            }

            GetDistanceCalculator(autorouteStartData).CalcDist(tempArSegments, false);
            foreach (string id in tempArSegments.Keys)
            {
                if (autorouteStartData.AutoRouteSegments.ContainsKey(id) == false)
                {
                    autorouteStartData.AutoRouteSegments.Add(id, tempArSegments[id]);
                }
            }
        }

        /// <summary>
        /// Connects each departure point to the first point of every non-MNPS SRS route whose last
        /// point is the first point of a usable MNPS track. This gives the search a way from
        /// departure onto such a track. Returns early when PACOTS tracks are off or the list is
        /// empty. SRS start points without identifier or position are skipped.
        /// </summary>
        private void AddPacotsDepartureRouteSegments(clsAutorouteStartData autorouteStartData)
        {
            if (!autorouteStartData.UsePACOTSTracks)
            {
                return;
            }
            if (autorouteStartData.PACOTSSRSList == null || !autorouteStartData.PACOTSSRSList.Any())
            {
                return;
            }

            var tempArSegments = new Dictionary<string, clsAutoRouteSegment>();
            var usablePacotsTracks = GetUsablePacotsTracks(autorouteStartData);

            foreach (AutorouteDeparturePoint autorouteDeparturePoint in autorouteStartData.FromItemList)
            {
                foreach (clsSRSData srsData in autorouteStartData.PACOTSSRSList.Where(p => p != null && p.IsMNPSTrack == false && p.SRSPoints.Any() && IsSRSRouteConnectedToPacots(p, usablePacotsTracks)))
                {
                    var point = srsData.SRSPoints.First().Point;
                    if (point == null || string.IsNullOrEmpty(point.Identifier) || point.Position == null)
                    {
                        continue;
                    }

                    var autoRouteSegment = new clsAutoRouteSegment(autorouteDeparturePoint.Point, point, autorouteStartData.CalcMethod, autorouteStartData.Flightlevel, autorouteStartData.ATCFlightlevel, ASType.ASt);
                    if (autorouteStartData.AutoRouteSegments.ContainsKey(autoRouteSegment.Id) == false && !tempArSegments.ContainsKey(autoRouteSegment.Id))
                    {
                        WriteToLog($"Adding FromItemList-PACOTS RT Connection Segment: {autoRouteSegment.Id}");
                        tempArSegments.Add(autoRouteSegment.Id, autoRouteSegment);
                    }
                }
            }

            CalculateDistanceAndAddSegments(autorouteStartData, tempArSegments);
        }

        /// <summary>
        /// Matches by point Id: the SRS route's last point must equal the first point of some
        /// usable track. Returns false for missing or empty input.
        /// </summary>
        private bool IsSRSRouteConnectedToPacots(clsSRSData srsData, List<clsSRSData> usablePacotsTracks)
        {
            if (srsData == null || srsData.SRSPoints == null || !srsData.SRSPoints.Any() || usablePacotsTracks == null || usablePacotsTracks.Any() == false)
            {
                return false;
            }

            return usablePacotsTracks.Any(t => t != null && t.SRSPoints != null && t.SRSPoints.Any() && srsData.SRSPoints.Last().Point.Id == t.SRSPoints.First().Point.Id);
        }

        /// <summary>
        /// Usable tracks are MNPS tracks whose total length, ADEP to track start plus track length
        /// plus track end to DEST, is under 1.5 times the direct ADEP-DEST distance. Example: a
        /// direct distance of 2000 gives a limit of 3000, so a total of 2900 is kept and one of
        /// 3100 dropped.
        /// </summary>
        private List<clsSRSData> GetUsablePacotsTracks(clsAutorouteStartData autorouteStartData)
        {
            var retVal = new List<clsSRSData>();

            if (autorouteStartData == null)
            {
                return retVal;
            }

            if (autorouteStartData.PACOTSSRSList == null || !autorouteStartData.PACOTSSRSList.Any())
            {
                return retVal;
            }

            var acceptableDistance = autorouteStartData.ADEP.Position.GCDistanceTo(autorouteStartData.DEST.Position)*1.5;
            retVal = autorouteStartData.PACOTSSRSList.Where(p => p != null && p.IsMNPSTrack && p.SRSPoints.Any() && CalculateDepDestDistanceViaSRS(autorouteStartData, p) < acceptableDistance).ToList();

            return retVal;
        }

        /// <summary>
        /// double.MaxValue for missing input keeps such a track out of any limit test. A stored
        /// Distance of zero is filled in first by CalculateSRSDistance.
        /// </summary>
        private double CalculateDepDestDistanceViaSRS(clsAutorouteStartData autorouteStartData, clsSRSData srsData)
        {
            if (autorouteStartData == null || srsData == null || srsData.SRSPoints == null || !srsData.SRSPoints.Any())
            {
                return double.MaxValue;
            }

            if (Math.Abs(srsData.Distance) < double.Epsilon)
            {
                CalculateSRSDistance(srsData);
            }

            return autorouteStartData.ADEP.Position.GCDistanceTo(srsData.SRSPoints.First().Position) + srsData.Distance + srsData.SRSPoints.Last().Position.GCDistanceTo(autorouteStartData.DEST.Position);
        }

        /// <summary>
        /// Sums great-circle distances between consecutive points and stores the result in
        /// srsData.Distance; for points P1, P2, P3 that is P1-P2 + P2-P3. With fewer than two
        /// points or a point lacking a position, Distance is left as it was.
        /// </summary>
        private void CalculateSRSDistance(clsSRSData srsData)
        {
            if (srsData == null || srsData.SRSPoints == null || srsData.SRSPoints.Any(p => p.Position == null) || srsData.SRSPoints.Count < 2)
            {
                return;
            }

            double distance = 0;
            clsSRSData.clsSRSPoint previousPoint = null;
            foreach (clsSRSData.clsSRSPoint point in srsData.SRSPoints)
            {
                if (previousPoint != null)
                {
                    distance = distance + previousPoint.Position.GCDistanceTo(point.Position);
                }
                previousPoint = point;
            }

            srsData.Distance = distance;
        }

        /// <summary>
        /// Returns null without an airport or position. The given id becomes the point's numeric
        /// identifier.
        /// </summary>
        private IPoint GetAirportPoint(int airportPointId, clsAPT airport)
        {
            if (airport == null || airport.Position == null)
            {
                return null;
            }

            return new EPoint(airportPointId, airport.Position.Latitude, airport.Position.Longitude, airport.FIR, airport.FIR, airport.Id, airport.Icao, airport.var.ToString(), "", airport.Name);
        }

        /// <summary>
        /// A point counts as a via when some non-null via has the same identifier and lies less
        /// than 1 distance unit from it, so a same-named point elsewhere is not marked. A null or
        /// empty via list gives false.
        /// </summary>
        private bool IsViaPoint(clsAutorouteStartData autorouteStartData, IPoint point)
        {
            bool isViaPoint = false;
            try
            {
                if (autorouteStartData.ViaList == null || !autorouteStartData.ViaList.Any())
                    return isViaPoint;

                foreach (IPoint viaItem in autorouteStartData.ViaList)
                {
                    if (viaItem != null && viaItem.Identifier == point.Identifier)
                    {
                        if (CalculateDistance(viaItem.Position, point.Position) < 1)
                        {
                            isViaPoint = true;
                            break;
                        }
                    }
                }
            }
            catch (Exception exc)
            {
                throw new Exception(exc.ToString());
            }

            return isViaPoint;
        }

        /// <summary>
        /// The two mixed overloads wrap the ISphericalCoordinate side in a clsPosition and use
        /// great-circle distance; the overload taking two ISphericalCoordinate values uses
        /// CalcDistanceTo instead.
        /// </summary>
        private static double CalculateDistance(ISphericalCoordinate fromPosition, clsPosition toPosition)
        {
            var fromClsPosition = new clsPosition(fromPosition.Latitude, fromPosition.Longitude);
            return fromClsPosition.GCDistanceTo(toPosition);
        }

        private static double CalculateDistance(clsPosition fromPosition, ISphericalCoordinate toPosition)
        {
            return fromPosition.GCDistanceTo(new clsPosition(toPosition.Latitude, toPosition.Longitude));
        }

        private double CalculateDistance(ISphericalCoordinate fromPosition, ISphericalCoordinate toPosition)
        {
            return fromPosition.CalcDistanceTo(toPosition, false);
        }

        /// <summary>
        /// The group index is the name's position in startData.EdgeGroups, and the name is added at
        /// the end on first use. Example: on an empty list "NAT-Tracks" gets 0 and a later
        /// "ArrivalRoutes" gets 1; further calls return the same numbers.
        /// </summary>
        private int AddRouteOptEdgeGroup(clsAutorouteStartData autorouteStartData, string groupName)
        {
            int edgeGroupIdInt = 0;
            try
            {
                if (autorouteStartData.EdgeGroups.Contains(groupName))
                {
                    edgeGroupIdInt = autorouteStartData.EdgeGroups.IndexOf(groupName);
                }
                else
                {
                    autorouteStartData.EdgeGroups.Add(groupName);
                    edgeGroupIdInt = autorouteStartData.EdgeGroups.Count - 1;
                }
            }
            catch (Exception exc)
            {
                throw new Exception(exc.ToString());
            }
            return edgeGroupIdInt;
        }

        /// <summary>
        /// Edges are identified by name: a known name returns its existing id without checking ends
        /// or cost, so the first edge with a name wins. Self-loops and unknown node ids return -1
        /// and add nothing. New ids are the count of named edges so far, giving 0, 1, 2 in
        /// insertion order.
        /// </summary>
        private int AddRouteOptEdge(string edgeName, int fromNode, int toNode, EdgeType edgeType, double edgeCost)
        {
            int edgeIdInt = 0;
            try
            {
                if (m_EdgeNames.ContainsKey(edgeName))
                {
                    return m_EdgeNames[edgeName];
                }

                if (fromNode == toNode)
                {
                    WriteToLog(string.Format("Error creating edge: {0}. The from-node: {1} is the same as the to-node: {2}", edgeName, fromNode, toNode));
                    return -1;
                }

                if (m_Nodes.ContainsKey(fromNode) == false)
                {
                    WriteToLog(string.Format("Error creating edge: {0}. The node with id: {1} does not exist", edgeName, fromNode));
                    return -1;
                }

                if (m_Nodes.ContainsKey(toNode) == false)
                {
                    WriteToLog(string.Format("Error creating edge: {0}. The node with id: {1} does not exist", edgeName, toNode));
                    return -1;
                }

                edgeIdInt = m_EdgeNames.Count;

                NodeInfo fromNodeInfo = m_Nodes[fromNode];
                NodeInfo toNodeInfo = m_Nodes[toNode];
                double weight = edgeCost;

                EdgeInfo edgeInfo = new EdgeInfo(fromNodeInfo, toNodeInfo, weight) { Name = edgeName };

                m_EdgeNames.Add(edgeName, edgeIdInt);
                m_Edges.Add(edgeIdInt, edgeInfo);

                WriteToLog(string.Format("Edge: {0} added. ", edgeName));
            }
            catch (Exception exc)
            {
                throw new Exception(exc.ToString());
            }
            return edgeIdInt;
        }

        /// <summary>
        /// Decides whether a segment leads into the destination area. With arrival routes, only
        /// arrival-route segments qualify. Without them and without a ToItem, a segment qualifies
        /// when arrival points exist by ending at one or within StarArrDist of EndPosition;
        /// otherwise it must end within ArrDist. With a ToItem, it must end at the ToItem's
        /// identifier, less than 1 unit from its position.
        /// </summary>
        private static bool IsEndSegment(clsAutorouteStartData autorouteStartData, clsAutoRouteSegment segment)
        {
            bool endSegment = false;
            try
            {
                if (autorouteStartData.ArrivalRoutesExists)
                {
                    if (segment.IsArrivalRoute)
                    {
                        endSegment = true;
                    }
                }
                else if (autorouteStartData.ToItem == null)
                {
                    if (segment != null)
                    {
                        if (autorouteStartData.ArrPointsExists)
                        {
                            if (IsArrPointSegment(autorouteStartData, segment))
                            {
                                endSegment = true;
                            }

                            if (CalculateDistance(segment.ToPoint.Position, autorouteStartData.EndPosition) < autorouteStartData.StarArrDist)
                            {
                                endSegment = true;
                            }
                        }
                        else
                        {
                            if (CalculateDistance(segment.ToPoint.Position, autorouteStartData.EndPosition) < autorouteStartData.ArrDist)
                            {
                                endSegment = true;
                            }
                        }
                    }
                }
                else
                {
                    if (segment != null && segment.ToPoint.Identifier == autorouteStartData.ToItem.Identifier && CalculateDistance(segment.ToPoint.Position, autorouteStartData.ToItem.Position) < 1)
                    {
                        endSegment = true;
                    }
                }

                return endSegment;
            }
            catch (Exception exc)
            {
                throw new Exception(exc.ToString());
            }
        }

        /// <summary>
        /// True when the segment's end identifier is a key of ArrPoints and the end lies less than
        /// 2 units from that arrival point's position. False for a null segment, no arrival points,
        /// or an end point without an identifier.
        /// </summary>
        private static bool IsArrPointSegment(clsAutorouteStartData autorouteStartData, clsAutoRouteSegment segment)
        {
            bool isArrPointSegment = false;
            try
            {
                if (segment == null)
                {
                    return isArrPointSegment;
                }

                if (!autorouteStartData.ArrPointsExists)
                {
                    return false;
                }

                if (segment.ToPoint == null || string.IsNullOrEmpty(segment.ToPoint.Identifier))
                {
                    return isArrPointSegment;
                }

                if (autorouteStartData.ArrPoints.ContainsKey(segment.ToPoint.Identifier) &&
                    CalculateDistance(autorouteStartData.ArrPoints[segment.ToPoint.Identifier], segment.ToPoint.Position) < 2)
                {
                    isArrPointSegment = true;
                }
            }
            catch (Exception exc)
            {
                throw new Exception(exc.ToString());
            }

            return isArrPointSegment;
        }

        /// <summary>
        /// Builds a segment from the given segment's end point to a DEST point carrying the DEST
        /// node id. Its Dist is copied into the given segment's DistanceToDest, so the input
        /// segment is changed as a side effect.
        /// </summary>
        private clsAutoRouteSegment GetEndPointSegment(clsAutorouteStartDataBaseClass autorouteStartData, clsAutoRouteSegment segment)
        {
            clsAutoRouteSegment endPointSegment = null;
            try
            {
                IPoint destPoint = GetAirportPoint(m_DestNodeIdInt, autorouteStartData.DEST);
                endPointSegment = new clsAutoRouteSegment(
                    segment.ToPoint,
                    destPoint,
                    autorouteStartData.CalcMethod,
                    autorouteStartData.Flightlevel,
                    autorouteStartData.ATCFlightlevel,
                    ASType.ASt);

                segment.DistanceToDest = endPointSegment.Dist;
            }
            catch (Exception exc)
            {
                throw new Exception(exc.ToString());
            }
            return endPointSegment;
        }

        private void WriteToLog(string logText)
        {
            bool logOn = false;
            if (IsLogEnabled && logOn)
            {
                s_Log.DebugFormat(logText);
            }
        }

        #endregion

        #region Private fields

        /// <summary>
        /// Nodes of all legs of the current attempt, in search order; filled by CreateShortestPath
        /// and read by GetRouteFromASPathResult.
        /// </summary>
        private List<Contracts.IVertex> m_RouteNodes;
        private Dictionary<string, clsAutoRouteSegment> m_ArrSegmentsNotSTAR;

        //Declare graph sent to the Shortest Path calculation class
        private Dictionary<int, NodeInfo> m_Nodes;
        //Contains a dictionary with the unique names of the Nodes added to the ASGraph object and their array Indexes.
        private Dictionary<string, int> m_NodeNames;
        /// <summary>
        /// Edge table keyed by the sequential id from AddRouteOptEdge; m_EdgeNames maps each edge
        /// name to that id.
        /// </summary>
        private Dictionary<int, EdgeInfo> m_Edges;
        private Dictionary<string, int> m_EdgeNames;

        /// <summary>
        /// Rebuilt on each CreateRouteOptSolution call from the node and edge tables.
        /// </summary>
        private ASGraphAdjacencyList m_Graph;

        /// <summary>
        /// Set by CreateRouteOptNetwork, and the search, the route builder and the synthetic DEST
        /// edges all depend on them, so that method must run first.
        /// </summary>
        private int m_AdepNodeIdInt;
        private int m_DestNodeIdInt;

        /// <summary>
        /// Maps a synthetic end-segment id to the graph node where the segment that produced it
        /// ends; read by GetFromNodeIdFromEndSegment.
        /// </summary>
        private Dictionary<string, int> m_EndSegmentIdList;

        private readonly bool IsLogEnabled;

        private bool m_IsInitialized;

        #endregion
    }
}
