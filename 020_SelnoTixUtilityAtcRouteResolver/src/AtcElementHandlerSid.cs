/*
 * Resolves a departure procedure token at the start of an ATC route. When the nav lookup
 * recognises the token as a SID for the departure, the handler fetches the procedure paths to the
 * following connection point. It picks one path by the configured strategy and appends that path's
 * points, up to the connection point, to the route graph. Handle sets the types of the elements it
 * consumes and reports through the result's offset how many it used: one for the SID alone, two
 * when the connection point is taken with it. A token the lookup does not know as a SID, sitting
 * first and followed by a point-like identifier, is accepted as a direct (DCT) departure. The
 * handler holds only the injected lookup service and mutates the element chain and graph passed
 * in.
 */
using SelnoTix.Utility.AtcRouteResolver.Contract;
using SelnoTix.Utility.AtcRouteResolver.Models;
using SelnoTix.Utility.AtcRouteResolver.Contract.NavLookup;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Utility.AtcRouteResolver.Graph;

namespace SelnoTix.Utility.AtcRouteResolver
{
    internal class AtcElementHandlerSid : AtcElementHandlerBase, IAtcElementHandlerSid
    {
        private readonly INavLookupService navLookupService;

        public AtcElementHandlerSid(INavLookupService navLookupService)
        {
            this.navLookupService = navLookupService;
        }

        public ElementHandlingResult Handle(AtcElement current, RoutePoint departure, SidStarInfo sidStar, Graph<RoutePoint> graph)
        {
            ElementHandlingResult result = new ElementHandlingResult();
            if (current == null)
                return AdjustResult(result, HandlingStatus.Failed, new AtcTokenError("<UNK>", "Current element in the ATC plan is not expected to be unassigned."));

            AtcElement prev = current.Previous;
            AtcElement next = current.Next;

            // A SID is accepted only as the first real element; anything before it other than an
            // initial speed/altitude group makes the route fail.
            if (navLookupService.IsSID(current.Ident, departure?.Identifier))
            {
                if (prev != null && prev.Type != AtcElementType.InitialSpeedAltitude)
                    return AdjustResult(result, HandlingStatus.Failed, new AtcTokenError(current.Ident, "SID identifier must be first in an ATC route."));

                // With nothing after the SID there is no exit point. If the ident is also a
                // waypoint, the default result is returned without marking the element; otherwise
                // the route fails.
                if (next == null)
                {
                    if (navLookupService.IsWaypoint(current.Ident))
                        return result;
                    else
                        return AdjustResult(result, HandlingStatus.Failed, new AtcTokenError(current.Ident, "No SID exit point specified."));
                }

                AtcElement connPointElement = next;
                // For an ambiguous ident that is both a SID and a waypoint, a following
                // non-waypoint returns the default result unmarked. When the SID name is not a
                // waypoint, the next token must be one.
                if (navLookupService.IsWaypoint(current.Ident))
                {
                    if (!navLookupService.IsWaypoint(next.Ident))
                        return result;
                }
                else if (!navLookupService.IsWaypoint(next.Ident))
                    return AdjustResult(result, HandlingStatus.Failed, new AtcTokenError(current.Ident, "A SID identifier must be followed by a point, " + next.Ident + " is not recognized as a point."));

                string destinationIdent = connPointElement.Ident;

                IEnumerable<IPath> paths = navLookupService.GetSid(current.Ident, destinationIdent, departure?.Identifier, "");
                
                // If no procedure reaches the connection point, the SID is still marked but only
                // it is consumed (offset 1). The connection point is left as the next element and
                // no SID points are added to the graph.
                if (paths == null || paths.Any() == false)
                {
                    result = AdjustResult(result, HandlingStatus.PartiallySuccessful, new AtcTokenError(current.Ident, "Error resolving SID " + current.Ident + " connecting to " + next.Ident + ". Treating the SID as a DCT."));
                    result.OffsetToNextElement += 1;
                    current.Type = AtcElementType.SID;
                    return result;
                }
                // chosenPath is null only when the strategy is None. In that case the SID is
                // marked and consumed without adding any procedure points.
                IPath chosenPath = GetPathForBestProcedure(paths, sidStar);
                if (chosenPath != null)
                {
                    // If the connection point is not on the chosen path, nothing is added and the
                    // SID degrades to a direct leg with a partial result.
                    if (AddSidPoints(current, connPointElement, chosenPath, graph) == false)
                    {
                        result = AdjustResult(result, HandlingStatus.PartiallySuccessful, new AtcTokenError(current.Ident, "Error finding the connection to " + next.Ident + " for SID " + current.Ident + ". Treating the SID as a DCT."));
                        result.OffsetToNextElement += 1;
                        current.Type = AtcElementType.SID;
                        return result;
                    }
                    // On success both the SID and its connection point are consumed (offset 2),
                    // because AddSidPoints already placed the connection point in the graph.
                    current.Type = AtcElementType.SID;
                    next.Type = AtcElementType.Point;
                    result.OffsetToNextElement += 2;
                }
                else
                {
                    current.Type = AtcElementType.SID;
                    result.OffsetToNextElement += 1;
                }
                result.Status = HandlingStatus.FullySuccessful;
            }
            else if (current.Ident?.Length <= 7)
            {
                // This is the fallback for a token the lookup does not know as a SID. A non-point
                // identifier of at most seven characters, or a DCT at route start, that is not an
                // airway, flight rule or STAY, is accepted as a direct departure. It must be first
                // and be followed by a point-like identifier. A null Ident skips this branch
                // because the lifted length comparison is false.
                if ((current.Ident != "DCT" && !AtcElementHandlerPoint.IsMatchForPointIdentifier(current.Ident))
                    || (current.Ident == "DCT" && (prev == null || prev.Type == AtcElementType.InitialSpeedAltitude)))
                {
                    if (!navLookupService.IsAirway(current.Ident) && !AtcElementHandlerFlightRule.IsFlightRule(current.Ident) && !AtcElementHandlerStay.IsStay(current.Ident))
                    {
                        if (prev == null || prev.Type == AtcElementType.InitialSpeedAltitude)
                        {
                            if (next != null && next.Ident != "DCT" && AtcElementHandlerPoint.IsMatchForPointIdentifier(next.Ident))
                            {
                                // An explicit DCT counts as full success; any other unrecognised
                                // name is kept but reported as partially successful.
                                if (current.Ident != "DCT")
                                    result = AdjustResult(result, HandlingStatus.PartiallySuccessful, new AtcTokenError(current.Ident, "Error resolving first element " + current.Ident + " as a SID. Treating it as a [DCT] SID."));
                                else
                                    result.Status = HandlingStatus.FullySuccessful;

                                current.Type = AtcElementType.SID;
                                result.OffsetToNextElement += 1;
                            }
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Returns null when the strategy is None. Shortest keeps a strictly shorter path and every
        /// other strategy keeps a strictly longer one, so ties go to the earliest path. For lengths
        /// 12, 8, 8, Shortest yields the second path and the default yields the first. Callers must
        /// pass a non-empty sequence because First is called on it.
        /// </summary>
        private IPath GetPathForBestProcedure(IEnumerable<IPath> sidPaths, SidStarInfo sidStar)
        {
            if (sidStar.SidStrategey != SidStarStrategyType.None)
            {
                IPath chosenPath = sidPaths.First();
                double bestLength = chosenPath.Length;
                foreach (IPath currSidPath in sidPaths)
                {
                    switch (sidStar.SidStrategey)
                    {
                        case SidStarStrategyType.Shortest:
                            if (currSidPath.Length < bestLength)
                            {
                                bestLength = currSidPath.Length;
                                chosenPath = currSidPath;
                            }
                            break;

                        default:
                            if (currSidPath.Length > bestLength)
                            {
                                bestLength = currSidPath.Length;
                                chosenPath = currSidPath;
                            }
                            break;
                    }
                }
                return chosenPath;
            }
            return null;
        }

        /// <summary>
        /// Stamps the given connection ident onto the value of every node returned by
        /// BuildExtendList.
        /// </summary>
        private void AddConnection(string connection, Graph<RoutePoint> graph)
        {
            foreach (Node<RoutePoint> rp in graph.BuildExtendList())
            {
                rp.Value.Connection = connection;
            }
        }

        /// <summary>
        /// Copies the chosen path's points from its start up to and including the first one whose
        /// identifier equals the connection element's ident. Each is tagged as a SID point with the
        /// SID's source and ident, except that the connection point takes the connection element's
        /// ATC source. For path A, B, C, D with connection C, the points A, B and C are appended in
        /// order and D is dropped. Points are collected first and added only once the connection is
        /// found, so a miss leaves the graph unchanged and returns false.
        /// </summary>
        private bool AddSidPoints(AtcElement sidElement, AtcElement connPointElement, IPath chosenPath, Graph<RoutePoint> graph)
        {
            bool found = false;
            List<RoutePoint> addedPoints = new List<RoutePoint>();
            for (int i = 0; i < chosenPath.Points.Count; i++)
            {
                RoutePoint navLookupPoint = chosenPath.Points[i];
                RoutePoint routePoint = new RoutePoint(navLookupPoint, PointSource.SIDPoint, sidElement.Source, string.Empty, string.Empty, sidElement.Ident);
                addedPoints.Add(routePoint);

                if (navLookupPoint.Identifier == connPointElement.Ident)
                {
                    routePoint.ATCSource = connPointElement.Source;
                    found = true;
                    break;
                }
            }

            if (found)
            {
                foreach(RoutePoint rp in addedPoints)
                {
                    graph.AddNextStep(rp);
                }
            }
            return found;
        }
    }
}
