/*
 * Produces suggestions, corrections and text edits for a partly typed ATC route string. It draws
 * airway, waypoint, SID, STAR and route data from an injected IATCRouteResolver, tied to one
 * departure airport and one destination airport. Each public lookup first checks IsValid, then
 * splits the string on spaces and judges only the last token and the one before it. It does so
 * through the private Is* wrappers, which themselves answer false while the helper is invalid.
 * LookupPredictions, LookupCorrections and LookupFlightlevelChange catch any exception, log it at
 * debug level and answer with an empty array instead of throwing. GetUpdateAction merges a chosen
 * suggestion back into the typed text.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Text.RegularExpressions;
using SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Business.Logic.Aviation.Route
{
    [SuppressMessage("ReSharper", "MemberCanBePrivate.Global")]
    public class ATCRouteStringHelper
    {
        // Constants

        public const string DCTString = "DCT";

        // Constructors

        public ATCRouteStringHelper(IATCRouteResolver routeParser, string departureAirportIdentifier, string destinationAirportIdentifier, int flightlevel, IEFlightRules flightRules)
        {
            // The constructor checks nothing, so a null resolver or an empty airport identifier is
            // accepted here and only shows up later as IsValid being false.
            RouteParser = routeParser;
            DepartureAirportIdentifier = departureAirportIdentifier;
            DestinationAirportIdentifier = destinationAirportIdentifier;
            Flightlevel = flightlevel;
            FlightRules = flightRules;
        }

        // Properties

        private IATCRouteResolver RouteParser { get; }

        public string DepartureAirportIdentifier { get; }

        public string DestinationAirportIdentifier { get; }

        /// <summary>
        /// Passed to the resolver with every full-route resolve; IsValid does not check it.
        /// </summary>
        public int Flightlevel { get; }

        /// <summary>
        /// Used only to format single speed or level tokens in LookupPredictions; IsValid does not
        /// check it, so a null value still counts as valid.
        /// </summary>
        public IEFlightRules FlightRules { get; }

        /// <summary>
        /// True only when a resolver is present and both airport identifiers are non-empty.
        /// </summary>
        public bool IsValid
        {
            get
            {
                if (RouteParser == null)
                {
                    return false;
                }

                if (string.IsNullOrEmpty(DepartureAirportIdentifier))
                {
                    return false;
                }

                if (string.IsNullOrEmpty(DestinationAirportIdentifier))
                {
                    return false;
                }

                return true;
            }
        }

        /// <summary>
        /// Tries the cases in a fixed order, and the first that applies wins; a token matching none
        /// of them falls through to the empty array at the end. A null routeString on a valid
        /// helper throws at ToUpperInvariant and ends in the catch block.
        /// </summary>
        public string[] LookupPredictions(string routeString)
        {
            try
            {
                if (!IsValid)
                {
                    return new string[0];
                }

                // Upper-casing lets lower-case input match the resolver lookups and the DCT check,
                // and the not-yet-used filters below search this upper-cased copy.
                var routeStringToTest = routeString.ToUpperInvariant();
                
                var previousItem = GetPreviousItem(routeStringToTest);
                var lastItem = GetLastItem(routeStringToTest);

                if (string.IsNullOrEmpty(lastItem))
                {
                    return new string[0];
                }

                //if DCT occurs, there are no predictions - so return empty array
                if (IsDirect(lastItem))
                {
                    return new string[0];
                }

                // An airway typed right after a waypoint lying on it offers that airway's other
                // waypoints. For "PNT A1" with PNT on A1, this gives every waypoint of A1 except
                // PNT. A name counts as used when the string contains it followed or preceded by a
                // space.
                if (IsAirway(lastItem) && 
                    IsWaypoint(previousItem) && 
                    RouteParser.GetWaypointsOnAirway(lastItem).Any(w => w == previousItem)
                )
                {
                    //return all waypoints on airway not yet used in the route string
                    return RouteParser.GetWaypointsOnAirway(lastItem)
                        .Where(w => !routeStringToTest.Contains(w + " ") && 
                                    !routeStringToTest.Contains(" " + w))
                        .ToArray();
                }
                
                // For a known waypoint after an airway it does not lie on, the token is read as a
                // prefix and completes to the airway's waypoints starting with it. As the first
                // token it may instead begin a SID name. Otherwise STARs of the destination
                // starting at the point come next, and failing those every airway through the
                // point.
                if (IsWaypoint(lastItem))
                {
                    if (IsAirway(previousItem) &&
                        RouteParser.GetWaypointsOnAirway(previousItem).All(w => w!=lastItem))
                    {
                        return RouteParser
                            .GetWaypointsOnAirwayStartingWith(previousItem, lastItem)
                            .Where(w => !routeStringToTest.Contains(w + " ") &&
                                        !routeStringToTest.Contains(" " + w))
                            .ToArray();
                    }
                    
                    // Only the first token of a route can be a SID, hence the empty previous-item
                    // check; when no SID matches, the code goes on to STARs.
                    if (string.IsNullOrEmpty(previousItem))
                    {
                        var sids = RouteParser.GetSidsStartingWith(lastItem, DepartureAirportIdentifier).ToArray();
                        if (sids.Any())
                        {
                            return sids;
                        }
                    }
                    var stars = RouteParser.GetStarsStartingAtPoint(lastItem, DestinationAirportIdentifier).ToArray();
                    if (stars.Any())
                    {
                        return stars;
                    }


                    // return all airways connecting this point
                    return RouteParser.GetAirwaysWithWaypoint(lastItem).ToArray();
                }
                
                // if SID is complete - return its end points
                if (IsSid(lastItem))
                {
                    // A complete SID name of the departure airport yields the end points the
                    // resolver lists for it.
                    var sidEndPoints = RouteParser.GetSidEndPoints(lastItem, DepartureAirportIdentifier);
                    return sidEndPoints.ToArray();
                }

                // From here the last token is neither a known waypoint nor a SID, so it is treated
                // as a partly typed name. As the first token it is a SID prefix; after an airway
                // it is a waypoint prefix on that airway, again leaving out names already used.
                if (string.IsNullOrEmpty(previousItem))
                {
                    var sids = RouteParser.GetSidsStartingWith(lastItem, DepartureAirportIdentifier).ToArray();
                    if (sids.Any())
                    {
                        return sids;
                    }
                }

                if (IsAirway(previousItem))
                {
                    var waypoints = RouteParser.GetWaypointsOnAirwayStartingWith(previousItem, lastItem);
                    
                    return waypoints
                        .Where(w => !routeStringToTest.Contains(w + " ") && 
                                    !routeStringToTest.Contains(" " + w))
                        .ToArray();
                }
                
                // The combined test must come before the speed-only and level-only tests, since a
                // token such as N0450F350 also matches the unanchored speed pattern. It answers
                // with the level part alone, here F350.
                if (IsSpeedFlightlevel(lastItem))
                {
                    return new[] {Parsing.GetInitialFlightlevelFromATCString(lastItem)};
                }

                // Speed-only and level-only tokens are handed to FlightRules for formatting, each
                // wrapped in a one-element array.
                if (IsSpeed(lastItem))
                {
                    return new[] {FlightRules.FormatATCRoute(lastItem)};
                }

                if (IsFlightlevel(lastItem))
                {
                    return new[] {FlightRules.FormatATCRoute(lastItem)};
                }
            }
            catch (Exception ex)
            {
                // intentionally do not throw exceptions, if they occurred in predictions - just debug
                ASLogManager.Instance.GetLogger(typeof(ATCRouteStringHelper)).DebugFormat("An error occurred when looking up predictions for the given route string: {0}{1}{2}", routeString, Environment.NewLine, ex);
            }

            return new string[0];
        }

        /// <summary>
        /// Unlike LookupPredictions, this does not upper-case the input. Only two consecutive
        /// points, each a waypoint or a position, give a result: the resolver's point-to-point
        /// connection between them. A last-token airway, a point following an airway, and every
        /// other combination answer with an empty array.
        /// </summary>
        public string[] LookupCorrections(string routeString)
        {
            try
            {
                if (!IsValid)
                {
                    return new string[0];
                }

                var previousItem = GetPreviousItem(routeString);
                var lastItem = GetLastItem(routeString);
                if (IsAirway(lastItem))
                {
                    return new string[0];
                }
                if (IsWaypoint(lastItem) || IsPosition(lastItem))
                {
                    if (IsAirway(previousItem))
                    {
                        return new string[0];
                    }
                    if (IsWaypoint(previousItem) || IsPosition(previousItem))
                    {
                        return RouteParser.GetPointToPointConnection(previousItem, lastItem).ToArray();
                    }
                }
            }
            catch (Exception ex)
            {
                // intentionally do not throw exceptions, if they occurred in predictions - just debug
                ASLogManager.Instance.GetLogger(typeof(ATCRouteStringHelper)).DebugFormat("An error occurred when looking up corrections for the given route string: {0}{1}{2}", routeString, Environment.NewLine, ex);
            }

            return new string[0];
        }

        /// <summary>
        /// Resolves the whole string through the resolver first and inspects the last token only
        /// after a successful resolve; an empty or DCT last token gives an empty array.
        /// </summary>
        public string[] LookupFlightlevelChange(string routeString)
        {
            try
            {
                if (!IsValid)
                {
                    return new string[0];
                }
                var atcRouteResolverResult = ResolveAtcRoute(routeString);
                if (atcRouteResolverResult.ResolveSuccess)
                {
                    var lastItem = GetLastItem(routeString);
                    if (string.IsNullOrEmpty(lastItem))
                    {
                        return new string[0];
                    }

                    //if DCT occurs, there are no predictions - so return empty array
                    if (IsDirect(lastItem))
                    {
                        return new string[0];
                    }
                }
            }
            catch (Exception ex)
            {
                // intentionally do not throw exceptions, if they occurred in predictions - just debug
                ASLogManager.Instance.GetLogger(typeof(ATCRouteStringHelper)).DebugFormat("An error occurred when looking up flightlevel changes for the given route string: {0}{1}{2}", routeString, Environment.NewLine, ex);
            }

            return new string[0];
        }

        /// <summary>
        /// Returns the text unchanged when the resolver accepts it as a route between the two
        /// airports, or when the whole text is a SID of the departure airport; otherwise it returns
        /// an empty string. The null check covers ResolveAtcRoute answering null for an invalid
        /// helper, where IsSid is false too. Exceptions are not caught here.
        /// </summary>
        public string ParseRoute(string text)
        {
            var atcRouteResolverResult = ResolveAtcRoute(text);
            if (atcRouteResolverResult != null && atcRouteResolverResult.ResolveSuccess)
            {
                return text;
            }

            if (IsSid(text))
            {
                return text;
            }

            return string.Empty;
        }

        /// <summary>
        /// Binds the string to the stored airports and flight level before handing it to the
        /// resolver; null stands for an invalid helper.
        /// </summary>
        private IATCRouteResolverResult ResolveAtcRoute(string routeString)
        {
            if (!IsValid)
            {
                return null;
            }
            return RouteParser.ResolveAtcRoute(DepartureAirportIdentifier, DestinationAirportIdentifier, routeString, Flightlevel);
        }

        /// <summary>
        /// A string without spaces is returned whole. Otherwise trimming and splitting with empty
        /// entries removed make runs of spaces and a trailing space harmless, e.g. "PNT  A1 " gives
        /// "A1". The empty check after Trim keeps Last() from throwing on a string of only spaces.
        /// </summary>
        private string GetLastItem(string routeString)
        {
            if (string.IsNullOrEmpty(routeString))
            {
                return string.Empty;
            }

            if (!routeString.Contains(" "))
            {
                return routeString;
            }

            var route = routeString.Trim();
            if (string.IsNullOrEmpty(route))
            {
                return string.Empty;
            }
            
            // Double spaces are annoying, remove em
            route = route.Split(" ".ToCharArray(), StringSplitOptions.RemoveEmptyEntries).Last();
            return route;
        }

        /// <summary>
        /// Splits the same way as GetLastItem so both refer to the same tokens. "PNT A1 PNT2" gives
        /// "A1", while " PNT " holds only one token and gives an empty string.
        /// </summary>
        private string GetPreviousItem(string routeString)
        {
            if (string.IsNullOrEmpty(routeString))
            {
                return string.Empty;
            }

            // see, if a space exists at all: if no space is in the string, return empty string
            if (!routeString.Contains(" "))
            {
                return string.Empty;
            }

            // trim string
            var route = routeString.Trim();
            if (string.IsNullOrEmpty(route))
            {
                return string.Empty;
            }

            // Double spaces are annoying, remove em
            var routeList = route.Split(" ".ToCharArray(), StringSplitOptions.RemoveEmptyEntries).ToList();
            if (routeList.Count > 1)
            {
                // this returns the second last item in the route
                return routeList[routeList.Count - 2];
            }

            return string.Empty;
        }

        /// <summary>
        /// The comparison is case-sensitive, so lower-case dct counts as direct only in
        /// LookupPredictions, which upper-cases first.
        /// </summary>
        private bool IsDirect(string routeStringItem)
        {
            if (routeStringItem.Trim() == DCTString)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Like the other Is* wrappers, this answers false for an invalid helper, which keeps a
        /// null resolver from being called; the SID and STAR checks are scoped to the departure and
        /// destination airport respectively.
        /// </summary>
        private bool IsAirway(string routeStringItem)
        {
            if (!IsValid)
            {
                return false;
            }
            return RouteParser.IsAirway(routeStringItem);
        }

        private bool IsWaypoint(string routeStringItem)
        {
            if (!IsValid)
            {
                return false;
            }
            return RouteParser.IsWaypoint(routeStringItem);
        }

        private bool IsPosition(string routeStringItem)
        {
            if (!IsValid)
            {
                return false;
            }
            return RouteParser.IsPosition(routeStringItem);
        }

        private bool IsSid(string routeStringItem)
        {
            if (!IsValid)
            {
                return false;
            }
            return RouteParser.IsSID(routeStringItem, DepartureAirportIdentifier);
        }

        private bool IsStar(string routeStringItem)
        {
            if (!IsValid)
            {
                return false;
            }
            return RouteParser.IsSTAR(routeStringItem, DestinationAirportIdentifier);
        }

        /// <summary>
        /// Keeps duplicates and sorts with the default string ordering.
        /// </summary>
        private string[] MergeLists(string[] list1, string[] list2)
        {
            var retVal = list1.ToList();
            retVal.AddRange(list2);
            return retVal.OrderBy(i => i).ToArray();
        }

        /// <summary>
        /// The pattern is unanchored, so any token containing a speed letter followed by three or
        /// four digits matches, a combined speed-and-level block included.
        /// </summary>
        private bool IsSpeed(string routeStringItem)
        {
            if (Regex.IsMatch(routeStringItem, @"[N|M|K]\d{3,4}"))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Also unanchored: any token containing F or S followed by three or four digits matches.
        /// </summary>
        private bool IsFlightlevel(string routeStringItem)
        {
            if (Regex.IsMatch(routeStringItem, @"[F|S]\d{3,4}"))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Matches a speed followed, after an optional whitespace, by an F or S level or by VFR,
        /// e.g. N0450F350 or K0830VFR; the pattern is the same as
        /// Parsing.SpeedFlightlevelBlockPattern.
        /// </summary>
        private bool IsSpeedFlightlevel(string routeStringItem)
        {
            if (Regex.IsMatch(routeStringItem, @"[N|M|K]\d{3,4}\s?(([F|S]\d{3,4})|(VFR))"))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Any failure is only written to the console, and the method then reports false.
        /// </summary>
        private bool RouteStringEndsWithAirway(string routeString)
        {
            try
            {
                var lastItem = GetLastItem(routeString);
                return IsAirway(lastItem);
            }
            catch (Exception exc)
            {
                Console.WriteLine(exc.ToString());
            }

            return false;
        }

        /// <summary>
        /// Merges a chosen suggestion into the typed text and sets Action to ReplaceAll whenever it
        /// builds a new text. The first case fits a suggestion spanning the last two tokens. For
        /// "XYZ PNT1 PNT2" and "PNT1 A1 PNT2", everything from the last PNT1 on is replaced, giving
        /// "XYZ PNT1 A1 PNT2". If that case's index check fails, the text stays unchanged.
        /// </summary>
        public AtcStringUpdateItem GetUpdateAction(string text, string itemContent)
        {
            var result = new AtcStringUpdateItem(text, itemContent);

            var previousItem = this.GetPreviousItem(text);
            var lastItem = this.GetLastItem(text);

            if (!string.IsNullOrEmpty(previousItem) &&
                !string.IsNullOrEmpty(lastItem) &&
                itemContent.StartsWith(previousItem, StringComparison.OrdinalIgnoreCase) &&
                itemContent.EndsWith(lastItem, StringComparison.OrdinalIgnoreCase))
            {
                var indexOfPrev = text.LastIndexOf(previousItem, StringComparison.Ordinal);
                var indexOfLast = text.LastIndexOf(lastItem, StringComparison.Ordinal);

                if (indexOfPrev >= 0 && indexOfLast < text.Length)
                {
                    result.ResultingText = text.Substring(0, indexOfPrev) + itemContent;
                    result.Action = AtcStringUpdateAction.ReplaceAll;
                }
            }
            else if (!string.IsNullOrEmpty(lastItem) && itemContent.StartsWith(lastItem, StringComparison.OrdinalIgnoreCase))
            {
                // The second case is a suggestion that completes the last token, which is
                // replaced. "PNT A" with "A1" gives "PNT A1", and a trailing space is dropped, so
                // "PNT A " also gives "PNT A1".
                var index = text.LastIndexOf(lastItem, StringComparison.Ordinal);
                if (index >= 0 && index < text.Length)
                {
                    result.ResultingText = text.Substring(0, index) + itemContent;
                    result.Action = AtcStringUpdateAction.ReplaceAll;
                }
            }
            else if (!text.EndsWith(" ")) // just add at end
            {
                // Otherwise the suggestion is added as a new token, with a separating space unless
                // the text already ends in one.
                result.ResultingText = text + " " + itemContent;
                result.Action = AtcStringUpdateAction.ReplaceAll;
            }
            else // just add at end with space
            {
                result.ResultingText = text + itemContent;
                result.Action = AtcStringUpdateAction.ReplaceAll;
            }
            return result;
        }
    }
}
