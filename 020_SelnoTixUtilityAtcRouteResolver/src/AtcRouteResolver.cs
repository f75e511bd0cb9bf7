/*
 * Turns a departure, destination and free-text ATC route into a resolved list of route points plus
 * a filed route string. Inputs are validated and both airports looked up first; the route text
 * gets the selected SID prepended and STAR appended, is split on spaces and tabs, and each token
 * becomes an AtcElement linked to its neighbours. A position index then walks the elements: an
 * optional initial speed/level token, then one SID attempt, then for each step the STAR handler
 * and, if it declines, the general handlers in a fixed order, each adding candidate points to a
 * shared graph and saying how far to advance. Finally the cheapest departure-to-destination path
 * is taken, speeds, levels and distances are filled in and the profile is checked.
 */
using SelnoTix.Utility.AtcRouteResolver.Contract;
using SelnoTix.Utility.AtcRouteResolver.Extensions;
using SelnoTix.Utility.AtcRouteResolver.Graph;
using SelnoTix.Utility.AtcRouteResolver.Models;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace SelnoTix.Utility.AtcRouteResolver
{
    /// <summary>
    /// The resolver keeps no per-call fields of its own; everything for one route lives in locals
    /// of ResolveAtcRoute.
    /// </summary>
    internal class AtcRouteResolver
    {
        private readonly INavLookupService navLookupService;
        private readonly IAtcElementHandlerSpeedAltitude speedAltHandler;
        private readonly IAtcElementHandlerSid sidHandler;
        private readonly IAtcElementHandlerStar starHandler;
        private readonly IAtcElementHandlerAirway airwayHandler;
        private readonly IAtcElementHandlerPoint pointHandler;
        private readonly IAtcElementHandlerDct dctHandler;
        private readonly IAtcElementHandlerNatTrack natHandler;
        private readonly IAtcElementHandlerFlightRule flightRuleHandler;
        private readonly IAtcElementHandlerStay stayHandler;
        private readonly IFinalRouteHandler finalRouteHandler;
        private readonly IAtcProfileChecker profileChecker;

        public AtcRouteResolver(
            INavLookupService navLookupService,
            IAtcElementHandlerSpeedAltitude speedAltHandler,
            IAtcElementHandlerSid sidHandler,
            IAtcElementHandlerStar starHandler,
            IAtcElementHandlerAirway airwayHandler,
            IAtcElementHandlerPoint pointHandler,
            IAtcElementHandlerDct dctHandler,
            IAtcElementHandlerNatTrack natHandler,
            IAtcElementHandlerFlightRule flightRuleHandler,
            IAtcElementHandlerStay stayHandler,
            IFinalRouteHandler finalRouteHandler,
            IAtcProfileChecker profileChecker)
        {
            this.navLookupService = navLookupService;
            this.speedAltHandler = speedAltHandler;
            this.sidHandler = sidHandler;
            this.starHandler = starHandler;
            this.airwayHandler = airwayHandler;
            this.pointHandler = pointHandler;
            this.dctHandler = dctHandler;
            this.natHandler = natHandler;
            this.flightRuleHandler = flightRuleHandler;
            this.stayHandler = stayHandler;
            this.finalRouteHandler = finalRouteHandler;
            this.profileChecker = profileChecker;
        }

        /// <summary>
        /// Returns a ResolveFailure as soon as an input check, the tokenizer or a handler fails;
        /// otherwise the built route result also carries the non-fatal errors that successful
        /// handlers reported.
        /// </summary>
        public ResolveResult ResolveAtcRoute(
            string dep,
            string dest,
            string atcRoute,
            string initialFlightlevel,
            string initialSpeed,
            SidStarInfo sidStar)
        {
            // Collects every problem found; the three required-value checks and both airport
            // lookups run without stopping early, so one failure can report all of them together.
            var tokenErrors = new List<AtcTokenError>();

            if (string.IsNullOrWhiteSpace(dep))
            {
                tokenErrors.Add(new AtcTokenError("DEP", $"Departure is required."));
            }

            if (string.IsNullOrWhiteSpace(dest))
            {
                tokenErrors.Add(new AtcTokenError("DEST", $"Destination is required."));
            }

            if (string.IsNullOrWhiteSpace(atcRoute))
            {
                tokenErrors.Add(new AtcTokenError("ROUTE", $"ATC route is required."));
            }

            // find both points for departure and destination airports, else return error
            var airportDeparture = navLookupService.GetAirport(dep);
            if (airportDeparture == null)
            {
                tokenErrors.Add(new AtcTokenError(dep, $"Departure airport {dep} not found."));
            }

            // find both points for departure and destination airports, else return error
            var airportDestination = navLookupService.GetAirport(dest);
            if (airportDestination == null)
            {
                tokenErrors.Add(new AtcTokenError(dest, $"Destination airport {dest} not found."));
            }

            // Stops here, before any graph work, when a required value is blank or either airport
            // is unknown.
            if (tokenErrors.Count > 0)
                return new ResolveFailure(tokenErrors);

            var departure = new RoutePoint(airportDeparture, PointSource.Departure, dep, initialFlightlevel, initialSpeed);
            var destination = new RoutePoint(airportDestination, PointSource.Destination, dest, initialFlightlevel, initialSpeed, "DCT");

            // Edges cost the great-circle distance between points and entering a point adds its
            // type penalty from GetNavPointPenalty, so between alternatives of similar length the
            // cheaper point type wins.
            var navGraph = new Graph<RoutePoint>(AtcElementHandlerUtils.GetGCDistance, GetNavPointPenalty);

            // check sid star
            var atcRouteStr = atcRoute.Replace("\r", " ").Replace("\n", " ");
            // Line breaks were already turned into spaces, so a multi-line route splits like a
            // single-line one; a null sidStar leaves the text as given.
            if (sidStar != null)
            {
                // add sid to route if it has been selected
                if (sidStar.SidStrategey != SidStarStrategyType.None)
                {
                    // Prepending makes the SID the first token, where the SID handler looks for
                    // it, and appending makes the STAR the last token.
                    atcRouteStr = sidStar.SID + " " + atcRouteStr;
                }
                
                // add star to route if it has been selected
                if (sidStar.StarStrategy != SidStarStrategyType.None)
                {
                    atcRouteStr = atcRouteStr + " " + sidStar.STAR;
                }
            }

            // split atc route to individual elements
            var atcSplit = atcRouteStr.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);

            // With no tokens the result is just departure followed by destination, with an empty
            // filed route.
            if (atcSplit.Length == 0)
                return AtcRouteBuilder.BuildRouteResult(new List<RoutePoint>() { departure, destination }, "", tokenErrors);

            // start tokenization
            var atcElements = new List<AtcElement>();
            AtcElement previous = null;

            // Each token keeps its raw text in Source while Ident has the speed/altitude suffix
            // removed; the Previous/Next links let handlers look at neighbouring tokens. Syntax
            // errors from stripping are checked only after all tokens are built, so every bad
            // token is reported at once.
            foreach (var entry in atcSplit)
            {
                var current = new AtcElement()
                {
                    Ident = StripAtcElement(entry, tokenErrors),
                    Source = entry,
                    Type = AtcElementType.Empty,
                    Previous = previous,
                };

                if (previous != null)
                    previous.Next = current;

                atcElements.Add(current);

                previous = current;
            }

            // tokenizer has detecded errors; return
            if (tokenErrors.Count > 0)
                return new ResolveFailure(tokenErrors);

            // Index of the first element not yet consumed; every successful handler result
            // advances it by its OffsetToNextElement.
            var elementOffset = 0;

            // check initial flight level and speed
            var initialSpeedAlt = CheckInitialSpeedAltitude(atcElements[elementOffset], ref initialSpeed, ref initialFlightlevel);

            // A leading token that is only a speed and level, such as N0450F350, overrides the
            // given initial values and is consumed; otherwise no element is skipped.
            if (AnySuccess(initialSpeedAlt.Status))
            {
                tokenErrors.AddRange(initialSpeedAlt.Errors);
                elementOffset += initialSpeedAlt.OffsetToNextElement;
            }
            else
            if (initialSpeedAlt.Status == HandlingStatus.Failed)
                return new ResolveFailure(initialSpeedAlt.Errors);

            // initial flight rule is VFR; discard any flight level
            if (initialFlightlevel == "VFR")
            {
                // A VFR initial level marks the departure VFR and leaves it, and the level passed
                // on to the final route, empty.
                departure.FlightRule = "VFR";
                initialFlightlevel = string.Empty;
            }

            departure.Altitude = initialFlightlevel;
            departure.Speed = initialSpeed;

            // insert departure point
            navGraph.AddNextStep(departure);

            // traverse atc elements
            if (elementOffset < atcElements.Count)
            {
                // The SID handler gets exactly one try, at the first element after any initial
                // speed/level token.
                var sidResult = sidHandler.Handle(atcElements[elementOffset], departure, sidStar, navGraph);

                if (AnySuccess(sidResult.Status))
                {
                    tokenErrors.AddRange(sidResult.Errors);
                    elementOffset += sidResult.OffsetToNextElement;
                }
                else
                if (sidResult.Status == HandlingStatus.Failed)
                {
                    return new ResolveFailure(sidResult.Errors);
                }

                // Order matters: for each element these are asked in turn and the first that
                // reports success or failure ends the search, so an earlier handler claims tokens
                // a later one could also accept.
                var handlers = new IAtcElementHandlerCommon[] { pointHandler, dctHandler, natHandler, flightRuleHandler, airwayHandler, stayHandler };

                // Counts consecutive iterations that succeed without advancing; because the check
                // is stuck > 5, the sixth such iteration in a row aborts.
                int stuck = 0;

                while (elementOffset < atcElements.Count)
                {
                    // The STAR handler is offered every element first, together with the
                    // destination point, before any general handler.
                    var result = starHandler.Handle(atcElements[elementOffset], destination, sidStar, navGraph);

                    if (AnySuccess(result.Status))
                    {
                        tokenErrors.AddRange(result.Errors);
                    }
                    else if (result.Status == HandlingStatus.Failed)
                    {
                        return new ResolveFailure(result.Errors);
                    }
                    else
                    {
                        foreach (var handler in handlers)
                        {
                            result = handler.Handle(atcElements[elementOffset], navGraph);

                            // continue to anther iteration
                            if (AnySuccess(result.Status))
                            {
                                tokenErrors.AddRange(result.Errors);
                                break;
                            }

                            // handler has failed, quit
                            if (result.Status == HandlingStatus.Failed)
                            {
                                return new ResolveFailure(result.Errors);
                            }
                        }
                    }

                    // Here result is the STAR result or, after a handler scan with no success, the
                    // last handler's result, so Unprocessed means no handler accepted the element.
                    if (result.Status == HandlingStatus.Unprocessed)
                    {
                        // none of handlers processed the elements, quit
                        tokenErrors.Add(new AtcTokenError(atcElements[elementOffset].Source, "Unrecognized element in the ATC route: " + atcElements[elementOffset].Source + "."));

                        return new ResolveFailure(tokenErrors);
                    }

                    // A zero offset leaves elementOffset unchanged, so the same element is offered
                    // to the handlers again in the next iteration.
                    if (result.OffsetToNextElement == 0)
                    {
                        stuck++;
                    }
                    else
                    {
                        elementOffset += result.OffsetToNextElement;
                        stuck = 0;
                    }

                    if (stuck > 5)
                    {
                        tokenErrors.Add(new AtcTokenError(atcElements[elementOffset].Source, $"Processing seems to have been stuck on element {atcElements[elementOffset].Source}. Terminated."));

                        return new ResolveFailure(tokenErrors);
                    }
                }
            }

            // add destination
            destination.Connection = AtcElementHandlerUtils.GetConnectorIdent(atcElements.Last());
            navGraph.AddNextStep(destination);

            // Departure was the first node added and destination the last, which is exactly what
            // ShortestPath searches between.
            var finalGraph = navGraph.ShortestPath();

            // construct final route
            var composed = profileChecker.CheckProfile(finalRouteHandler.ComposeFinalRoute(finalGraph, initialSpeed, initialFlightlevel)).ToList();

            // construct filed route
            var simpleAtcRoute = finalRouteHandler.AddMissingDirects(atcElements);
            var simpleAtcElements = string.Join(" ", simpleAtcRoute);

            return AtcRouteBuilder.BuildRouteResult(composed, simpleAtcElements, tokenErrors);
        }

        /// <summary>
        /// Partial success counts as success: its errors are kept but processing continues.
        /// </summary>
        private bool AnySuccess(HandlingStatus status)
            => status == HandlingStatus.FullySuccessful || status == HandlingStatus.PartiallySuccessful;

        /// <summary>
        /// Returns the token without its speed/altitude part. A '/' still present means the suffix
        /// was not recognized: under 5 characters adds a syntax error, and a non-STAY token adds
        /// each matching specific speed message plus a general format error, so one token can add
        /// several errors.
        /// </summary>
        private string StripAtcElement(string atcItem, List<AtcTokenError> errorList)
        {
            var result = speedAltHandler.RemoveSpeedAltitude(atcItem);

            // something happening near speed/altitude component, check if it's an error
            if (result.Contains("/"))
            {
                if (result.Length < 5)
                {
                    errorList.Add(new AtcTokenError(atcItem, $"Syntax error near '/' for item '{atcItem}'."));
                }

                if (!result.StartsWith("STAY"))
                {
                    // Matches a trailing '/' with N or K and only three digits, optionally
                    // followed by a level, for example /N450F350.
                    if (rexShortSpeedNKError.IsMatch(result))
                    {
                        errorList.Add(new AtcTokenError(atcItem, $"A speed change requires 4 digits on element {atcItem}."));
                    }

                    // Matches a trailing speed with no level after it, for example /N0450 or
                    // /M082.
                    if (rexNoAltitudeError.IsMatch(result))
                    {
                        errorList.Add(new AtcTokenError(atcItem, $"A speed change must include a flight level on element {atcItem}."));
                    }

                    errorList.Add(new AtcTokenError(atcItem, $"Invalid format of speed and flight level change on element {atcItem}."));
                }
            }

            return result;
        }

        /// <summary>
        /// Accepts the element only when it consists entirely of a speed part and an altitude part:
        /// for N0450F350, extraction yielding N0450 and F350 gives 5 + 4, equal to the 9-character
        /// source. The values are then written back through the ref parameters.
        /// </summary>
        private ElementHandlingResult CheckInitialSpeedAltitude(AtcElement current, ref string speed, ref string altitude)
        {
            var result = new ElementHandlingResult();

            var spd = speedAltHandler.ExtractSpeedComponent(current.Source);
            var alt = speedAltHandler.ExtractAltitudeComponent(current.Source);

            if (!string.IsNullOrEmpty(spd) && !string.IsNullOrEmpty(alt) && current.Source.Length == spd.Length + alt.Length)
            {
                speed = spd;
                altitude = alt;
                current.Type = AtcElementType.InitialSpeedAltitude;

                // Consumes exactly this one element.
                result.OffsetToNextElement++;
                result.Status = HandlingStatus.FullySuccessful;
            }

            return result;
        }

        /// <summary>
        /// Other point types get zero, so they add only their distance cost to a path.
        /// </summary>
        private double GetNavPointPenalty(RoutePoint point)
        {
            switch (point.Type)
            {
                case Contract.PointType.Waypoint:
                    return 10.0; // small penalty for waypoints
                case Contract.PointType.NDB:
                    return 20.0; // bigger penalty for ndbs
                case Contract.PointType.Terminal:
                    return 40.0; // even bigger penalty for airports
                default:
                    return 0.0D;
            }
        }

        /// <summary>
        /// Both patterns ignore case and are anchored to the end of the stripped token.
        /// </summary>
        private static readonly Regex rexShortSpeedNKError = new Regex(@"/[NK]\d{3}(?:[FA]\d{3}|[SM]\d{4}|VFR)?$", RegexOptions.Compiled | RegexOptions.IgnoreCase);
        private static readonly Regex rexNoAltitudeError = new Regex(@"/(?:[NK]\d{4}|M\d{3})$", RegexOptions.Compiled | RegexOptions.IgnoreCase);
    }
}
