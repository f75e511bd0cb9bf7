/*
 * Expands an airway token in a parsed ATC route into the chain of route points between the point
 * before it and the element after it. Handle checks that the token is a known airway, that it sits
 * after a point or after a flight rule that follows a point, and that something follows it. It
 * then resolves the segment with ResolveAirway and replaces the graph's last step with one branch
 * holding the airway points. The entry point takes the replaced point's speed, level, rule and
 * connection, and both the airway and the next element are marked as consumed. ResolveAirway is
 * public so the point handler can ask whether an ambiguous name really works as an airway between
 * its neighbours.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Utility.AtcRouteResolver.Contract;
using SelnoTix.Utility.AtcRouteResolver.Graph;
using SelnoTix.Utility.AtcRouteResolver.Models;

namespace SelnoTix.Utility.AtcRouteResolver
{
    internal class AtcElementHandlerAirway : AtcElementHandlerBase, IAtcElementHandlerAirway
    {
        private readonly INavLookupService navLookupService;


        public AtcElementHandlerAirway(INavLookupService navLookupService)
        {
            this.navLookupService = navLookupService;
        }

        /// <summary>
        /// Returns the fresh result untouched when the ident is not an airway. On success the
        /// offset is two, because the airway and its exit element are both consumed here.
        /// </summary>
        public ElementHandlingResult Handle(AtcElement current, Graph<RoutePoint> graph)
        {
            var result = new ElementHandlingResult();
            if (current == null)
            {
                result = this.AdjustResult(result, HandlingStatus.Failed, new AtcTokenError("<UNK>", "Current element in the ATC plan is not expected to be unassigned."));
                return result;
            }

            if (this.navLookupService.IsAirway(current.Ident))
            {
                var previous = current.Previous;
                var next = current.Next;
                // An airway right after the initial speed/level element counts as the start of the
                // route, just as if nothing came before it.
                if (previous == null || previous.Type == AtcElementType.InitialSpeedAltitude)
                {
                    result = this.AdjustResult(result, HandlingStatus.Failed, new AtcTokenError(current.Ident, "An ATC route cannot start with an airway identifier."));
                    return result;
                }

                if (next == null)
                {
                    result = this.AdjustResult(result, HandlingStatus.Failed, new AtcTokenError(current.Ident, "An ATC route cannot end with an airway identifier."));
                    return result;
                }

                if (previous.Type != AtcElementType.Point && previous.Type != AtcElementType.Rule)
                {
                    result = this.AdjustResult(result, HandlingStatus.Failed, new AtcTokenError(current.Ident, "An airway identifier " + current.Ident + " must follow a point or a flight rule, " + previous.Ident + " is neither."));
                    return result;
                }

                // After a flight rule, the entry point is the element before the rule: "ABC IFR
                // UL9 XYZ" enters UL9 at ABC.
                var prevPointIdentifier = previous.Ident;
                if (previous.Type == AtcElementType.Rule || previous.Type == AtcElementType.Stay)
                {
                    if (previous.Previous != null)
                    {
                        prevPointIdentifier = previous.Previous.Ident;
                    }
                    else
                    {
                        result = this.AdjustResult(result, HandlingStatus.Failed, new AtcTokenError(current.Ident, "An ATC route cannot start with an airway identifier."));
                        return result;
                    }
                }

                var nextPointIdentifier = next.Ident;
                // Direction matters: if the exit comes before the entry in every directed portion,
                // the result is empty and the token fails.
                var route = ResolveAirway(current.Ident, prevPointIdentifier, nextPointIdentifier);
                if (!route.Any())
                {
                    result = this.AdjustResult(result, HandlingStatus.Failed, new AtcTokenError(current.Ident, current.Ident + " does not connect " + prevPointIdentifier + " and " + nextPointIdentifier + " in the specified direction."));
                    return result;
                }

                // The last graph step holds the entry point added earlier. The resolved route
                // starts with a point of that same identifier, so the step is dropped to avoid
                // listing the entry twice.
                var prevPoint = AtcElementHandlerUtils.GetLastPoint(graph);
                graph.RemoveLastStep();

                // GetAdjustedPoint blanked altitude and speed on every airway point, so the entry
                // point takes back the values from the point it replaces.
                this.AdjustFirstPoint(route.First(), prevPoint);
                // The exit point keeps the following token's source text, because that token is
                // consumed below and never becomes a point of its own.
                this.AdjustLastPoint(route.Last(), next);

                // The whole airway becomes one step holding a single branch, which is the ordered
                // list of points.
                graph.AddNextStep(new List<List<RoutePoint>> { route.ToList() });

                // A source longer than the ident means text such as a speed/level suffix was
                // attached to the airway token, and that is rejected.
                if (current.Source.Length > current.Ident.Length)
                {
                    result = this.AdjustResult(result, HandlingStatus.Failed, new AtcTokenError(current.Ident, "Speed/level change is not allowed on the airway element: " + current.Source + "."));
                    return result;
                }

                current.Type = AtcElementType.Airway;
                ++result.OffsetToNextElement;

                // Marking the next element as a point and counting it in the offset makes the
                // airway's exit point stand in for it.
                next.Type = AtcElementType.Point;
                ++result.OffsetToNextElement;

                result.Status = HandlingStatus.FullySuccessful;
                return result;
            }

            return result;
        }

        /// <summary>
        /// The CruiseTable is copied only when the previous point has one, so an empty value never
        /// overwrites the airway point's own table.
        /// </summary>
        private void AdjustFirstPoint(RoutePoint firstPoint, RoutePoint prevPoint)
        {
            firstPoint.Altitude = prevPoint.Altitude;
            firstPoint.Speed = prevPoint.Speed;
            firstPoint.FlightRule = prevPoint.FlightRule;
            firstPoint.Connection = prevPoint.Connection;
            if (!string.IsNullOrEmpty(prevPoint.CruiseTable))
            {
                firstPoint.CruiseTable = prevPoint.CruiseTable;
            }
            firstPoint.ATCSource = prevPoint.ATCSource;
        }

        private void AdjustLastPoint(RoutePoint lastPoint, AtcElement next)
        {
            lastPoint.ATCSource = next.Source;
        }

        /// <summary>
        /// Walks each directed portion in order and returns the first slice that runs from the
        /// entry to the exit, both ends included. For the portion A B C D with entry B and exit D,
        /// it yields B and D as connector points and C as an airway point. With entry D and exit B
        /// that portion yields nothing and the next portion is tried. If entry equals exit, the
        /// single matching point is returned. An unknown airway or one without portions gives an
        /// empty sequence.
        /// </summary>
        public IEnumerable<RoutePoint> ResolveAirway(string identifier, string entryPointIdentifier, string exitPointIdentifier)
        {
            var airway = this.navLookupService.GetAirway(identifier);
            if (airway != null
                && airway.DirectedRoutePortions != null
                && airway.DirectedRoutePortions.Any())
            {
                foreach (var directedRoutePortion in airway.DirectedRoutePortions)
                {
                    var points = new List<RoutePoint>();
                    var entryFound = false;
                    var exitFound = false;
                    foreach (var point in directedRoutePortion.ConnectedPoints)
                    {
                        var sourceType = PointSource.Airway;
                        // The !entryFound test makes only the first occurrence of the entry
                        // identifier start the slice.
                        if (!entryFound && point.Identifier == entryPointIdentifier)
                        {
                            entryFound = true;
                            sourceType = PointSource.AirwayConnectorPoint;
                        }

                        if (entryFound)
                        {
                            if (point.Identifier == exitPointIdentifier)
                            {
                                exitFound = true;
                                sourceType = PointSource.AirwayConnectorPoint;
                            }
                            points.Add(this.GetAdjustedPoint(point, sourceType));
                        }

                        if (entryFound && exitFound)
                        {
                            return points;
                        }
                    }
                }
            }

            return Enumerable.Empty<RoutePoint>();
        }

        /// <summary>
        /// Returns a copy of the point with speed and altitude cleared. Interior airway points take
        /// their Connection as ATCSource, while connector points keep their own ATCSource.
        /// </summary>
        private RoutePoint GetAdjustedPoint(RoutePoint point, PointSource source)
        {
            return new RoutePoint(point)
            {
                Source = source,
                Altitude = string.Empty,
                Speed = string.Empty,
                ATCSource = source == PointSource.Airway ? point.Connection : point.ATCSource,
            };
        }
    }
}
