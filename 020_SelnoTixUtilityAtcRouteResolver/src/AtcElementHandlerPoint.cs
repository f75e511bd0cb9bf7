/*
 * Turns point-like tokens into candidate route points and adds them to the graph as a new step.
 * The form is chosen by pattern, in this order: named waypoint, waypoint plus heading and
 * distance, absolute latitude/longitude, and asterisk-prefixed user-defined waypoint. A name can
 * resolve to several navigation points, and all of them go into one step as alternatives. On
 * success the token is marked as a Point and consumes only itself. A token that fits no pattern,
 * or that the lookup does not know as its kind of point, returns the fresh result untouched. The
 * exception is a malformed coordinate, which fails. A named waypoint that is also an airway is
 * first tested against its neighbours through the airway handler, and it is declined when it reads
 * as an airway.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using SelnoTix.Utility.AtcRouteResolver.Contract;
using SelnoTix.Utility.AtcRouteResolver.Graph;
using SelnoTix.Utility.AtcRouteResolver.Models;

namespace SelnoTix.Utility.AtcRouteResolver
{
    internal class AtcElementHandlerPoint : AtcElementHandlerBase, IAtcElementHandlerPoint
    {
        /// <summary>
        /// Two to five letters or digits, for example "ABC12". This also matches three-letter
        /// tokens such as "DCT" or "IFR".
        /// </summary>
        private static readonly Regex rexWaypointIdentifier = new Regex(@"^[0-9A-Z]{2,5}$", RegexOptions.Compiled | RegexOptions.IgnoreCase);
        /// <summary>
        /// A waypoint name followed by exactly six digits: three for heading and three for
        /// distance, for example "ABC090025".
        /// </summary>
        private static readonly Regex rexHeadingDistFromWaypoint = new Regex(@"^[0-9A-Z]{2,5}[0-9]{6}$", RegexOptions.Compiled | RegexOptions.IgnoreCase);
        /// <summary>
        /// Latitude digits with N or S, then longitude digits with E or W, for example
        /// "5230N01345E".
        /// </summary>
        private static readonly Regex rexAbsPointPosition = new Regex(@"^[0-9]{2,6}[NS][0-9]{3,7}[EW]$", RegexOptions.Compiled | RegexOptions.IgnoreCase);
        /// <summary>
        /// Extracts the latitude part, letter included, from a token that already matched the
        /// absolute-position pattern.
        /// </summary>
        private static readonly Regex rexPositionNS = new Regex(@"^[0-9]{2,6}[NS]", RegexOptions.Compiled | RegexOptions.IgnoreCase);
        /// <summary>
        /// Extracts the longitude part, letter included, from the end of the token.
        /// </summary>
        private static readonly Regex rexPositionEW = new Regex(@"[0-9]{3,7}[EW]$", RegexOptions.Compiled | RegexOptions.IgnoreCase);
        /// <summary>
        /// An asterisk followed by two to five letters or digits, for example "*USR1".
        /// </summary>
        private static readonly Regex rexUserDefinedWaypointIdentifier = new Regex(@"^\*[0-9A-Z]{2,5}$", RegexOptions.Compiled | RegexOptions.IgnoreCase);


        private readonly INavLookupService navLookupService;
        private readonly IAtcElementHandlerAirway airwayHandler;


        public AtcElementHandlerPoint(INavLookupService navLookupService, IAtcElementHandlerAirway airwayHandler)
        {
            this.navLookupService = navLookupService;
            this.airwayHandler = airwayHandler;
        }

        public ElementHandlingResult Handle(AtcElement current, Graph<RoutePoint> graph)
        {
            var result = new ElementHandlingResult();
            if (current == null)
            {
                result = this.AdjustResult(result, HandlingStatus.Failed, new AtcTokenError("<UNK>", "Current element in the ATC plan is not expected to be unassigned."));
                return result;
            }

            var previous = current.Previous;
            var next = current.Next;

            // The branches are tried in order, and only the first pattern that matches is ever
            // checked against the lookup.
            if (rexWaypointIdentifier.IsMatch(current.Ident))
            {
                if (this.navLookupService.IsWaypoint(current.Ident))
                {
                    // A known waypoint that spells a flight rule is not turned into a point here.
                    if (AtcElementHandlerFlightRule.IsFlightRule(current.Ident))
                    {
                        return result;
                    }

                    IEnumerable<RoutePoint> points = null;
                    // The flag name aside, airwayExpected set to true lets the token go on as a
                    // waypoint, and false declines it. At a route edge or next to DCT the name
                    // stays a point. Otherwise it stays a point only when the airway does not join
                    // the neighbours and at least one nav point with that name is non-terminal.
                    if (this.navLookupService.IsAirway(current.Ident))
                    {
                        var airwayExpected = false;
                        if (previous == null || next == null)
                        {
                            airwayExpected = true;
                        }
                        else if (previous.Ident == "DCT" || next.Ident == "DCT")
                        {
                            airwayExpected = true;
                        }
                        else
                        {
                            var prevPointIdentifier = previous.Ident;
                            // The same skip over a flight rule or stay that the airway handler
                            // uses. If the rule has no predecessor, the rule's own ident is kept
                            // as the entry.
                            if (previous.Type == AtcElementType.Rule || previous.Type == AtcElementType.Stay)
                            {
                                if (previous.Previous != null)
                                {
                                    prevPointIdentifier = previous.Previous.Ident;
                                }
                            }
                            var airwayDefinition = this.airwayHandler.ResolveAirway(current.Ident, prevPointIdentifier, next.Ident);
                            if (!airwayDefinition.Any())
                            {
                                points = this.navLookupService.GetNavPoint(current.Ident);
                                if (points != null)
                                {
                                    foreach (var point in points)
                                    {
                                        if (point.Type != PointType.Terminal)
                                        {
                                            airwayExpected = true;
                                            break;
                                        }
                                    }
                                }
                            }
                        }

                        if (!airwayExpected)
                        {
                            return result;
                        }
                    }

                    // The nav points may already have been loaded by the airway check above, and
                    // they are reused here.
                    if (points == null)
                    {
                        points = this.navLookupService.GetNavPoint(current.Ident);
                    }

                    if (points == null || !points.Any())
                    {
                        result = this.AdjustResult(result, HandlingStatus.Failed, new AtcTokenError(current.Ident, "Waypoint " + current.Ident + " not found."));
                        return result;
                    }

                    var newPoints = new List<RoutePoint>();
                    foreach (var point in points)
                    {
                        // Each candidate gets PointSource.Waypoint, the token's source text, and
                        // the connector that GetConnectorIdent derives from the element.
                        var connector = AtcElementHandlerUtils.GetConnectorIdent(current);
                        var newPoint = new RoutePoint(
                            point, 
                            PointSource.Waypoint,
                            current.Source,
                            string.Empty,
                            string.Empty,
                            connector
                        );

                        newPoints.Add(newPoint);
                    }

                    graph.AddNextStep(newPoints);

                    current.Type = AtcElementType.Point;
                    ++result.OffsetToNextElement;
                    result.Status = HandlingStatus.FullySuccessful;
                    return result;
                }
            }
            else if (rexHeadingDistFromWaypoint.IsMatch(current.Ident))
            {
                // Removes the six trailing digits: "ABC090025" gives "ABC".
                var pointIdentifier = current.Ident.Substring(0, current.Ident.Length - 6);
                if (this.navLookupService.IsWaypoint(pointIdentifier))
                {
                    var points = this.navLookupService.GetNavPoint(pointIdentifier);
                    if (points == null || !points.Any())
                    {
                        result = this.AdjustResult(result, HandlingStatus.Failed, new AtcTokenError(pointIdentifier, "Waypoint " + pointIdentifier + " (in " + current.Source + ") not found."));
                        return result;
                    }

                    // The regex guarantees digits, so parsing cannot fail. "ABC090025" gives
                    // heading 90 and distance 25.
                    var heading = int.Parse(current.Ident.Substring(current.Ident.Length - 6, 3));
                    var distance = int.Parse(current.Ident.Substring(current.Ident.Length - 3, 3));

                    var newPoints = new List<RoutePoint>();
                    foreach (var point in points)
                    {
                        // The candidate keeps the full token as its identifier and the connection
                        // "DCT", and it is moved off the base waypoint by heading and distance.
                        var newPoint = new RoutePoint(point, PointSource.WaypointEx, current.Source, string.Empty, string.Empty, "DCT")
                        {
                            Identifier = current.Ident
                        };
                        AtcElementHandlerUtils.ChangePositionWithHeadingAndDistance(newPoint, heading, distance);

                        newPoints.Add(newPoint);
                    }

                    graph.AddNextStep(newPoints);

                    current.Type = AtcElementType.Point;
                    ++result.OffsetToNextElement;
                    result.Status = HandlingStatus.FullySuccessful;
                    return result;
                }
            }
            else if (rexAbsPointPosition.IsMatch(current.Ident))
            {
                var posNS = rexPositionNS.Match(current.Ident).Value;
                var posEW = rexPositionEW.Match(current.Ident).Value;
                // The latitude part must be an even digit count plus the letter, and the longitude
                // must have one digit more. "52N013E" gives 3 and 4, which passes. "5230N01345E"
                // gives 5 and 6, which passes. "5230N0134E" gives 5 and 5, which fails.
                if (posNS.Length % 2 == 1 && posEW.Length == posNS.Length + 1)
                {
                    var newPoint = AtcElementHandlerUtils.LatLongToPoint(posNS, posEW);
                    newPoint.Identifier = current.Ident;
                    newPoint.Source = PointSource.Absolute;
                    newPoint.ATCSource = current.Source;
                    newPoint.Connection = "DCT";
                    // A coordinate produces exactly one point, so the single-point overload adds
                    // it as its own step.
                    graph.AddNextStep(newPoint);

                    current.Type = AtcElementType.Point;
                    ++result.OffsetToNextElement;
                    result.Status = HandlingStatus.FullySuccessful;
                }
                else
                {
                    // Unlike the named forms, a coordinate that matches the pattern but has
                    // unbalanced parts fails instead of being left for another reading.
                    result = base.AdjustResult(result, HandlingStatus.Failed, new AtcTokenError(current.Ident, "Wrong waypoint format for " + current.Ident + "."));
                }

                return result;
            }
            else if (rexUserDefinedWaypointIdentifier.IsMatch(current.Ident))
            {
                // A well-formed user-defined name that the lookup does not know falls through
                // unhandled.
                if (this.navLookupService.IsUserDefinedWaypoint(current.Ident))
                {
                    var points = this.navLookupService.GetUserDefinedWaypoint(current.Ident);
                    if (points == null || !points.Any())
                    {
                        result = this.AdjustResult(result, HandlingStatus.Failed, new AtcTokenError(current.Ident, "User-defined waypoint " + current.Ident + " not found."));
                        return result;
                    }

                    var newPoints = new List<RoutePoint>();
                    foreach (var point in points)
                    {
                        var newPoint = new RoutePoint(
                            point,
                            PointSource.Waypoint,
                            current.Source,
                            string.Empty,
                            string.Empty,
                            "DCT"
                        );

                        newPoints.Add(newPoint);
                    }

                    graph.AddNextStep(newPoints);

                    current.Type = AtcElementType.Point;
                    ++result.OffsetToNextElement;
                    result.Status = HandlingStatus.FullySuccessful;
                    return result;
                }
            }

            return result;
        }

        /// <summary>
        /// Checks form only, with no lookup. "DCT" is excluded explicitly because it would
        /// otherwise match the waypoint pattern.
        /// </summary>
        public static bool IsMatchForPointIdentifier(string atcItem)
        {
            return atcItem != "DCT" && (rexWaypointIdentifier.IsMatch(atcItem)
                || rexHeadingDistFromWaypoint.IsMatch(atcItem)
                || rexAbsPointPosition.IsMatch(atcItem)
                || rexUserDefinedWaypointIdentifier.IsMatch(atcItem));
        }
    }
}
