/*
 * Resolves an arrival procedure token at the end of an ATC route. When the nav lookup recognises
 * the last token as a STAR for the destination, the handler fetches the procedure paths from the
 * preceding point. It picks one path by the configured strategy and appends the path's points
 * after that entry point to the route graph. A route made of the STAR token alone goes to
 * HandleSingleElement, which uses the token as both procedure and entry point. A token the lookup
 * does not know as a STAR, sitting last after a point, is accepted as a direct (DCT) arrival. The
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
    internal class AtcElementHandlerStar : AtcElementHandlerBase, IAtcElementHandlerStar
    {
        private readonly INavLookupService navLookupService;

        public AtcElementHandlerStar(INavLookupService navLookupService)
        {
            this.navLookupService = navLookupService;
        }

        public ElementHandlingResult Handle(AtcElement current, RoutePoint destination, SidStarInfo sidStar, Graph<RoutePoint> graph)
        {
            ElementHandlingResult result = new ElementHandlingResult();
            if (current == null)
                return AdjustResult(result, HandlingStatus.Failed, new AtcTokenError("<UNK>", "Current element in the ATC plan is not expected to be unassigned."));

            AtcElement prev = current.Previous;
            AtcElement next = current.Next;

            if (navLookupService.IsSTAR(current.Ident, destination?.Identifier))
            {
                // When the STAR follows an explicit DCT, nothing is done and the default result is
                // returned; a null prev passes this test.
                if (prev?.Ident != "DCT")
                {
                    bool isWpt = navLookupService.IsWaypoint(current.Ident);
                    // This branch handles a STAR token that makes up the whole route.
                    if (prev == null && next == null)
                    {
                        return HandleSingleElement(current, destination, isWpt, sidStar, graph);
                    }
                    // A STAR with no predecessor is rejected unless its ident is also a waypoint.
                    if (prev == null && isWpt == false)
                        return AdjustResult(result, HandlingStatus.Failed, new AtcTokenError(current.Ident, "STAR identifier must be last in an ATC route."));
                    // Only a final element is resolved as a STAR. If anything follows it, the
                    // default result is returned without marking the element.
                    if (next != null)
                        return result;
                    // Unless the ident is also a waypoint, the entry element must already be typed
                    // as a point, flight rule or STAY.
                    if (isWpt == false && prev.Type != AtcElementType.Point && prev.Type != AtcElementType.Rule && prev.Type != AtcElementType.Stay)
                        return AdjustResult(result, HandlingStatus.Failed, new AtcTokenError(current.Ident, "A STAR identifier must follow a point, " + prev.Ident + " is not recognized as a point."));

                    // Paths are looked up from the previous token's ident to the destination,
                    // constrained by the destination runway taken from sidStar.
                    IEnumerable<IPath> paths = navLookupService.GetStar(current.Ident, prev.Ident, destination?.Identifier, sidStar.DestRW);
                    if (paths == null || paths.Any() == false)
                    {
                        // When no path exists, an ident that is also a waypoint is left unclaimed.
                        // Otherwise the STAR is marked and treated as a direct leg with a partial
                        // result.
                        if (isWpt == true)
                            return result;

                        result = AdjustResult(result, HandlingStatus.PartiallySuccessful, new AtcTokenError(current.Ident, "Error resolving STAR " + current.Ident + " connecting from " + prev.Ident + ". Treating the STAR as a DCT."));
                        current.Type = AtcElementType.STAR;
                        result.OffsetToNextElement += 1;
                        return result;
                    }
                    // A null choice (strategy None) skips adding points, but the STAR is still
                    // marked and counted as fully successful.
                    IPath chosenPath = GetPathForBestProcedure(paths, sidStar);
                    if (chosenPath != null)
                    {
                        if (AddStarPoints(current, prev, chosenPath, graph) == false)
                        {
                            result = AdjustResult(result, HandlingStatus.PartiallySuccessful, new AtcTokenError(current.Ident, "Error finding the connection from " + prev.Ident + " for STAR " + current.Ident + ". Treating the STAR as a DCT."));
                            current.Type = AtcElementType.STAR;
                            result.OffsetToNextElement += 1;
                            return result;
                        }
                    }
                    // Only the STAR itself is consumed (offset 1), because its entry point was
                    // handled before it.
                    current.Type = AtcElementType.STAR;
                    result.OffsetToNextElement += 1;
                    result.Status = HandlingStatus.FullySuccessful;
                }
            }
            else if (current.Ident?.Length <= 7)
            {
                // This is the fallback for a token the lookup does not know as a STAR. A non-point
                // identifier, or a DCT that ends the route, that is not an airway, flight rule or
                // STAY, is accepted as a direct arrival. It must be last and must follow a point.
                // DCT yields full success; any other name yields a partial one.
                if ((current.Ident != "DCT" && !AtcElementHandlerPoint.IsMatchForPointIdentifier(current.Ident))
                    || (current.Ident == "DCT" && next == null))
                {
                    if (!navLookupService.IsAirway(current.Ident) && !AtcElementHandlerFlightRule.IsFlightRule(current.Ident) && !AtcElementHandlerStay.IsStay(current.Ident))
                    {
                        if (next == null && prev?.Type == AtcElementType.Point)
                        {
                            if (current.Ident != "DCT")
                                result = AdjustResult(result, HandlingStatus.PartiallySuccessful, new AtcTokenError(current.Ident, "Error resolving last element " + current.Ident + " as a STAR. Treating it as a [DCT] STAR."));
                            else
                                result.Status = HandlingStatus.FullySuccessful;

                            current.Type = AtcElementType.STAR;
                            result.OffsetToNextElement += 1;
                            return result;
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Handles a route made only of the STAR token by using its ident as both procedure and
        /// entry point. Missing paths fail only when the ident is not a waypoint. Otherwise the
        /// result is fully successful, whatever AddStarPoints returns.
        /// </summary>
        public ElementHandlingResult HandleSingleElement(AtcElement current, RoutePoint destination, bool isCurrentWaypoint, SidStarInfo sidStar, Graph<RoutePoint> graph)
        {
            ElementHandlingResult result = new ElementHandlingResult();
            string currIdent = current.Ident;
            IEnumerable<IPath> paths = navLookupService.GetStar(currIdent, currIdent, destination?.Identifier, sidStar.DestRW);
            if ((paths == null || paths.Any() == false) && isCurrentWaypoint == false)
                return AdjustResult(result, HandlingStatus.Failed, new AtcTokenError(current.Ident, "The STAR " + currIdent + " is not connected to " + currIdent + "."));

            IPath chosenPath = GetPathForBestProcedure(paths, sidStar);
            if (chosenPath != null)
            {
                AddStarPoints(current, current, chosenPath, graph);
            }
            current.Type = AtcElementType.STAR;
            result.OffsetToNextElement += 1;
            result.Status = HandlingStatus.FullySuccessful;
            return result;
        }

        /// <summary>
        /// Makes the same choice as the SID handler: strictly shortest for Shortest, strictly
        /// longest otherwise, ties to the earliest path. It also returns null for a null or empty
        /// sequence, which HandleSingleElement reaches when a waypoint ident has no paths.
        /// </summary>
        private static IPath GetPathForBestProcedure(IEnumerable<IPath> starPaths, SidStarInfo sidStar)
        {
            if (sidStar.SidStrategey != SidStarStrategyType.None && starPaths != null && starPaths.Any())
            {
                IPath chosenPath = starPaths.First();
                double bestLength = chosenPath.Length;
                foreach (IPath currSidPath in starPaths)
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
        /// Skips path points until the first whose identifier equals the entry element's ident. At
        /// that point it re-marks the graph's last point as a STAR point, then appends every later
        /// point tagged with the STAR's source and ident. For path P, Q, R, S entering at Q, only R
        /// and S are added. If the entry point never appears, nothing is added and false is
        /// returned. Unlike the SID case, points are added while the path is walked.
        /// </summary>
        private bool AddStarPoints(AtcElement starElement, AtcElement connPointElement, IPath chosenPath, Graph<RoutePoint> graph)
        {
            bool found = false;

            for (int i = 0; i < chosenPath.Points.Count; i++)
            {
                RoutePoint navLookupPoint = chosenPath.Points[i];
                if (found == false)
                {
                    if (navLookupPoint.Identifier == connPointElement.Ident)
                    {
                        found = true;
                        RoutePoint last = AtcElementHandlerUtils.GetLastPoint(graph);
                        if (last != null)
                        {
                            last.Source = PointSource.STARPoint;
                        }
                    }
                }
                else
                {
                    RoutePoint routePoint = new RoutePoint(navLookupPoint, PointSource.STARPoint, starElement.Source, string.Empty, string.Empty, starElement.Ident);
                    graph.AddNextStep(routePoint);
                }
            }
            return found;
        }
    }
}
