/*
 * Turns a free-text ATC route between a departure and a destination airport into an ordered list
 * of route points with coordinates, levels, speeds and leg distances. ResolveATCRoute splits the
 * text into tokens, strips trailing speed/level suffixes, and walks a linked list of ATCElement
 * nodes through a chain of Check methods that share one node reference. Each check either claims
 * the token, marks its type, adds a step of candidate points to a Graph and advances the node, or
 * returns false so the next check can try. The Graph is built with GCD as the distance and
 * NavPointPenalty as a per-point cost, and its ShortestPath result is walked once more to carry
 * speed and level forward, add distances and rebuild the route text with explicit DCT between
 * adjacent points. All nav data comes from the injected INavLookupService, and rejected input
 * surfaces as ATCRouteException.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using SelnoTix.Geography.Calculations;

namespace SelnoTix.Utility.ATCRoute
{
    public class ATCRouteResolver
    {
        /// <summary>
        /// Only source of nav data for every check: airports, waypoints, airways, SIDs, STARs and
        /// user-defined points.
        /// </summary>
        private readonly INavLookupService navLookupService;

        
        /// <summary>
        /// Compiled once by the constructor and shared by every resolve call; the rex_P_* and
        /// rex_sixd patterns only pull parts out of tokens that a full pattern has already matched.
        /// </summary>
        private Regex rex_Ident;
        private Regex rex_IdentEx;
        private Regex rex_Point;
        private Regex rex_Point2;
        private Regex rex_Point3;
        private Regex rex_Point4;
        private Regex rex_UserDefinedPoint;
        private Regex rex_P_LatN;
        private Regex rex_P_LatS;
        private Regex rex_P_LonW;
        private Regex rex_P_LonE;
        private Regex rex_sixd;
        private Regex rex_spfl1;
        private Regex rex_spfl2;
        private Regex rex_spfl3;
        private Regex rex_spfl4;
        private Regex rex_spfl5;
        private Regex rex_spfl6;
        private Regex rex_spfl7;
        private Regex rex_spfl_error1;
        private Regex rex_spfl_error2;

        /// <summary>
        /// Used as the value that getSpeedAndFlightlevel resets the rule to before parsing.
        /// </summary>
        private const string FLDEFAULT = "";
        private const string SPEEDDEFAULT = "";

        public ATCRouteResolver(INavLookupService navLookupService)
        {
            this.navLookupService = navLookupService;
            // Every check method reads the regex fields, so they must exist before any
            // ResolveATCRoute call.
            ATCRouteResolver_Init_Regex();
        }

        private void ATCRouteResolver_Init_Regex()
        {
            // A plain identifier of 2 to 5 letters or digits, e.g. FIV.
            rex_Ident = new Regex(@"^[0-9a-zA-Z]{2,5}$", RegexOptions.Compiled);
            // An identifier followed by exactly six digits, e.g. FIV010030, which CheckNavPoint
            // splits into three digits of degrees and three of distance.
            rex_IdentEx = new Regex(@"^[0-9a-zA-Z]{2,5}\d{6}$", RegexOptions.Compiled);
            // Absolute coordinates in the N/W quadrant, e.g. 4620N00805W; the next three patterns
            // cover N/E, S/W and S/E, and each quadrant decides which signs CheckNavPoint flips.
            rex_Point = new Regex(@"^\d{2,6}N\d{3,7}W$", RegexOptions.Compiled);
            rex_Point2 = new Regex(@"^\d{2,6}N\d{3,7}E$", RegexOptions.Compiled);
            rex_Point3 = new Regex(@"^\d{2,6}S\d{3,7}W$", RegexOptions.Compiled);
            rex_Point4 = new Regex(@"^\d{2,6}S\d{3,7}E$", RegexOptions.Compiled);
            // A user-defined point is an identifier prefixed with an asterisk, e.g. *FIV.
            rex_UserDefinedPoint = new Regex(@"^\*[0-9a-zA-Z]{2,5}$", RegexOptions.Compiled);
            // Start-anchored latitude digits with their hemisphere letter; end-anchored longitude
            // digits with theirs in the next patterns.
            rex_P_LatN = new Regex(@"^\d{2,6}N", RegexOptions.Compiled);
            rex_P_LatS = new Regex(@"^\d{2,6}S", RegexOptions.Compiled);
            rex_P_LonW = new Regex(@"\d{3,7}W$", RegexOptions.Compiled);
            rex_P_LonE = new Regex(@"\d{3,7}E$", RegexOptions.Compiled);
            // The trailing six digits of an extended identifier.
            rex_sixd = new Regex(@"\d{6}$", RegexOptions.Compiled);
            // Trailing speed/level suffixes, all end-anchored: N or K with four digits then F or A
            // with three (/N0450F350), M with three digits then F or A (/M078F350), the same
            // speeds with S or M and four digits (/N0450S1130), a speed followed by VFR, and a
            // level only (/F350).
            rex_spfl1 = new Regex(@"/[NK]\d{4}[FA]\d{3}$", RegexOptions.Compiled);
            rex_spfl2 = new Regex(@"/M\d{3}[FA]\d{3}$", RegexOptions.Compiled);
            rex_spfl3 = new Regex(@"/[NK]\d{4}[SM]\d{4}$", RegexOptions.Compiled);
            rex_spfl4 = new Regex(@"/M\d{3}[SM]\d{4}$", RegexOptions.Compiled);
            rex_spfl5 = new Regex(@"/[NK]\d{4}VFR$", RegexOptions.Compiled);
            rex_spfl6 = new Regex(@"/M\d{3}VFR$", RegexOptions.Compiled);
            rex_spfl7 = new Regex(@"/F\d{3}$", RegexOptions.Compiled);
            // Malformed suffixes used only to pick an error message: an N or K speed with three
            // digits instead of four, or a speed with no level after it.
            rex_spfl_error1 = new Regex(@"/[NK]\d{3}([FA]\d{3}|[SM]\d{4})$", RegexOptions.Compiled);
            rex_spfl_error2 = new Regex(@"/([NK]\d{4}|M\d{3})$", RegexOptions.Compiled);
        }

        /// <summary>
        /// Moves the point in place by the given bearing and distance through Destination.Offset;
        /// only Lat and Lon change.
        /// </summary>
        public void Extendpoint(ATCRoutePoint point, int degrees, int distance)
        {
            // Offset takes distance before degrees, the reverse of this method's parameter order.
            var ret = Destination.Offset(new Position() { Latitude = point.Lat, Longitude = point.Lon }, distance, degrees);
            point.Lat = ret.Latitude;
            point.Lon = ret.Longitude;
        }

        /// <summary>
        /// Great-circle distance between two route points; the same function is the Graph's edge
        /// cost and the leg distance written into the result, so path choice and reported distances
        /// agree.
        /// </summary>
        private double GCD(ATCRoutePoint from, ATCRoutePoint to)
        {
            var ret = new Position();
            ret.Latitude = from.Lat;
            ret.Longitude = from.Lon;
            var target = new Position() { Latitude = to.Lat, Longitude = to.Lon };
            return GreatCircleDistance.CalculateSpherical(ret, target, 3440.0647948164146);
        }

        /// <summary>
        /// Cuts every airway of the given name down to the stretch between entry and exit, always
        /// ordered entry first, whatever direction the airway is stored in.
        /// </summary>
        private IEnumerable<Airway> ResolveAirway(string airway, string entry, string exit)
        {
            //Filter correct ACs
            LinkedList<IATCRoutePoint> awy = new LinkedList<IATCRoutePoint>();
            // A name can return several airways; each is searched on its own and can add at most
            // one segment.
            var ac = navLookupService.GetAirway(airway);

            List<Airway> tmpAirway = new List<Airway>();
            foreach (var item in ac)
            {
                // awy is reused for every candidate and must start empty for each.
                awy.Clear();
                bool entry_found = false;
                bool exit_found = false;
                bool reverse = false;
                var points = item.Points.ToArray();
                for (int i = 0; i < points.Length; i++)
                {
                    var point = points[i];
                    // else-if means a point equal to entry is never also counted as the exit.
                    if (point.Identifier == entry)
                        entry_found = true;
                    else if (point.Identifier == exit)
                    {
                        exit_found = true;
                        // Exit seen before entry means the airway runs the other way, so points
                        // are collected backwards and prepended.
                        if (!entry_found)
                            reverse = true;
                    }
                    if (entry_found || exit_found)
                    {
                        if (reverse)
                        {
                            // Reversed points take the cruise table of the stored point before
                            // them. Trace with A B C D, entry C, exit A: A gets an empty table,
                            // then B gets A's, C gets B's, giving C B A.
                            var reversePoint = new ATCRoutePoint(point, NavPointSource.Waypoint, "", "", "");
                            if (i > 0)
                                reversePoint.CruiseTable = points[i - 1].CruiseTable;
                            // The first point collected in reverse ends up last in the segment, so
                            // it gets an empty table.
                            if (awy.Count == 0)
                                reversePoint.CruiseTable = "";
                            awy.AddFirst(reversePoint);
                        }
                        else
                        {
                            var forwardPoint = new ATCRoutePoint(point, NavPointSource.Waypoint, "", "", "");
                            // The exit point closes the segment forward, so it carries no cruise
                            // table; earlier points keep their own.
                            if (entry_found & exit_found)
                                forwardPoint.CruiseTable = "";
                            else
                                forwardPoint.CruiseTable = point.CruiseTable;
                            awy.AddLast(forwardPoint);
                        }
                    }
                    // Stops at the first point that completes the pair; airways that lack either
                    // point add nothing.
                    if (entry_found & exit_found)
                    {
                        tmpAirway.Add(new Airway(awy));
                        break;
                    }
                }
            }

            // Empty when no airway connects the two points; callers read that as "does not
            // connect".
            return tmpAirway;
        }

        /// <summary>
        /// Returns the uppercased token without a trailing speed/level suffix, and throws if any
        /// slash is left that is not part of a STAY token.
        /// </summary>
        private string stripATCElement(string atcElement)
        {
            var ret = atcElement.ToUpperInvariant();
            // Each pattern is end-anchored, so at most the final suffix is removed; e.g.
            // FIV/N0450F350 becomes FIV.
            if (ret.Contains('/'))
            {
                ret = rex_spfl1.Replace(ret, string.Empty);
                ret = rex_spfl2.Replace(ret, string.Empty);
                ret = rex_spfl3.Replace(ret, string.Empty);
                ret = rex_spfl4.Replace(ret, string.Empty);
                ret = rex_spfl5.Replace(ret, string.Empty);
                ret = rex_spfl6.Replace(ret, string.Empty);
                ret = rex_spfl7.Replace(ret, string.Empty);
            }

            if (ret.Contains('/'))
            {
                // A slash that survives in a token shorter than five characters is rejected before
                // Substring(0, 4) could run on a short string.
                if (ret.Count() < 5)
                    throw ATCRouteException.SyntaxExceptionInvalidLonelySlash();
                // STAY tokens such as STAY1/0130 keep their own slash and pass through unchanged.
                if (!ret.Substring(0, 4).Equals("STAY"))
                {
                    // The two malformed patterns only refine the message; any other leftover slash
                    // falls through to the generic format error.
                    if (rex_spfl_error1.IsMatch(ret))
                        throw ATCRouteException.SyntaxExceptionInvalidSpeedandLevelChangeSpeed3Digits(atcElement);

                    if (rex_spfl_error2.IsMatch(ret))
                        throw ATCRouteException.SyntaxExceptionInvalidSpeedandLevelChangeSpeedOnly(atcElement);

                    throw ATCRouteException.SyntaxExceptionInvalidSpeedandLevelChangeInvalidFormat(atcElement);
                }
            }
            return ret;
        }

        /// <summary>
        /// Reads the speed/level suffix from a point's original token text and overwrites speed and
        /// fl only when a suffix is found, so the caller's values carry forward from earlier
        /// points.
        /// </summary>
        private void getSpeedAndFlightlevel(string atcElement, ref string speed, ref string fl, ref string rule)
        {
            // The rule is reset on every call so a VFR suffix affects only the point that carries
            // it.
            rule = FLDEFAULT;

            //N0003A015
            var matches = rex_spfl1.Matches(atcElement);
            if (matches.Count == 1)
            {
                if (matches[0].Value[0] == '/')
                {
                    // For /N0450F350: characters 1–5 give speed N0450 and 6–9 give fl F350.
                    speed = matches[0].Value.Substring(1, 5);
                    fl = matches[0].Value.Substring(6, 4);
                    return;
                }
            }
            //M003A0030
            matches = rex_spfl2.Matches(atcElement);
            if (matches.Count == 1)
            {
                if (matches[0].Value[0] == '/')
                {
                    // For /M078F350: speed M078 from characters 1–4, fl F350 from 5–8.
                    speed = matches[0].Value.Substring(1, 4);
                    fl = matches[0].Value.Substring(5, 4);
                    return;
                }
            }
            //N0003S2300
            matches = rex_spfl3.Matches(atcElement);
            if (matches.Count == 1)
            {
                if (matches[0].Value[0] == '/')
                {
                    // For /N0450S1130: speed N0450 and the five-character level S1130.
                    speed = matches[0].Value.Substring(1, 5);
                    fl = matches[0].Value.Substring(6, 5);
                    return;
                }
            }
            //M003S2300
            matches = rex_spfl4.Matches(atcElement);
            if (matches.Count == 1)
            {
                if (matches[0].Value[0] == '/')
                {
                    speed = matches[0].Value.Substring(1, 4);
                    fl = matches[0].Value.Substring(5, 5);
                    return;
                }
            }
            //N0003VFR
            matches = rex_spfl5.Matches(atcElement);
            if (matches.Count == 1)
            {
                if (matches[0].Value[0] == '/')
                {
                    // VFR suffixes set a speed and the rule but leave fl unchanged;
                    // ResolveATCRoute clears the level itself.
                    speed = matches[0].Value.Substring(1, 5);
                    rule = "VFR";
                    return;
                }
            }
            //M003VFR
            matches = rex_spfl6.Matches(atcElement);
            if (matches.Count == 1)
            {
                if (matches[0].Value[0] == '/')
                {
                    speed = matches[0].Value.Substring(1, 4);
                    rule = "VFR";
                    return;
                }
            }
            //Flightlevel_only
            matches = rex_spfl7.Matches(atcElement);
            {
                if (matches.Count == 1)
                {
                    if (matches[0].Value[0] == '/')
                    {
                        // A level-only suffix such as /F350 updates fl and keeps the current
                        // speed.
                        fl = matches[0].Value.Substring(1, 4);
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Treats the first token as the route's initial speed and level when it is exactly a
        /// speed/level group such as N0450F350, then moves past it.
        /// </summary>
        private void CheckInitialSpeedAndFlightLevel(ref LinkedListNode<ATCElement> node, ref string speed, ref string fl)
        {
            // The suffix patterns all start with a slash, so one is prefixed to the bare token to
            // reuse them.
            int speedlength = 0;
            int fllength = 0;
            //N0003A015
            if (rex_spfl1.IsMatch("/" + node.Value.Ident))
            {
                speedlength = 5;
                fllength = 4;
            }
            else
                //M003A0030 
                if (rex_spfl2.IsMatch("/" + node.Value.Ident))
                {
                    speedlength = 4;
                    fllength = 4;
                }
                else
                    //N0003S2300 
                    if (rex_spfl3.IsMatch("/" + node.Value.Ident))
                    {
                        speedlength = 5;
                        fllength = 5;
                    }
                    else
                        //M003S2300 
                        if (rex_spfl4.IsMatch("/" + node.Value.Ident))
                        {
                            speedlength = 4;
                            fllength = 5;
                        }
                        else
                            //N0003VFR 
                            if (rex_spfl5.IsMatch("/" + node.Value.Ident))
                            {
                                // For the VFR forms the three-letter level part is the text VFR,
                                // which ResolveATCRoute later turns into a flight rule.
                                speedlength = 5;
                                fllength = 3;
                            }
                            else
                                //M003VFR 
                                if (rex_spfl6.IsMatch("/" + node.Value.Ident))
                                {
                                    speedlength = 4;
                                    fllength = 3;
                                }

            if (speedlength > 0)
            {
                // The patterns are only end-anchored, so the length check rejects tokens with
                // extra leading text, e.g. XN0450F350 is 10 characters against 9.
                if (node.Value.Ident.Length == (speedlength + fllength))
                {
                    speed = node.Value.Ident.Substring(0, speedlength);
                    fl = node.Value.Ident.Substring(speedlength, fllength);
                    node.Value.Type = ATCElementType.InitialFLSpeed;
                    // node can become null here when the route has only this token; CheckSID
                    // checks for that.
                    node = node.Next;
                }
            }
        }

        /// <summary>
        /// Handles a leading SID token, either expanding it into graph points up to its exit
        /// waypoint or only marking it, depending on the SID strategy.
        /// </summary>
        private void CheckSID(ref LinkedListNode<ATCElement> node, string dep, SidStarInfo sidstar, Graph<ATCRoutePoint> graph)
        {
            // Reached when the route held only an initial speed/level group.
            if (node == null)
                return;
            if (navLookupService.IsSID(node.Value.Ident, dep))
            {
                // A SID may only open the route or follow the initial speed/level group.
                if (node.Previous != null)
                {
                    if (node.Previous.Value.Type != ATCElementType.InitialFLSpeed)
                        throw ATCRouteException.SIDExceptionNotFirst();
                }
                // A SID name that is also a waypoint is left unclaimed so the main loop resolves
                // it as a point.
                if (node.Next == null)
                {
                    if (navLookupService.IsWaypoint(node.Value.Ident))
                        return;
                    throw ATCRouteException.SIDExceptionMissingExit();
                }
                // When the token is both a SID and a waypoint and the next token is not a
                // waypoint, it is treated as a waypoint instead.
                if (navLookupService.IsWaypoint(node.Value.Ident))
                {
                    if (!navLookupService.IsWaypoint(node.Next.Value.Ident))
                        return;
                }
                else
                {
                    if (!navLookupService.IsWaypoint(node.Next.Value.Ident))
                        throw ATCRouteException.SIDExceptionNextNotPoint(node.Next.Value.Ident);
                }

                // The next token is the SID exit and selects the procedure together with the
                // departure runway.
                IEnumerable<IPath> sids = navLookupService.GetSid(node.Value.Ident, node.Next.Value.Ident, dep, sidstar.DepRW);

                if (sids.Count() == 0)
                {
                    throw ATCRouteException.SIDExceptionEmptySID(node.Value.Ident, node.Next.Value.Ident);
                }

                // Shortest keeps the procedure with the smallest Length; any other strategy except
                // None keeps the largest; ties keep the first found.
                if (sidstar.SidStrategey != SidStarStrategyType.None)
                {
                    var ffsidstar = sids.First();
                    double sidlen = sids.First().Length;
                    foreach (var sid in sids)
                    {
                        if (sidstar.SidStrategey == SidStarStrategyType.Shortest)
                        {
                            if (sid.Length < sidlen)
                            {
                                sidlen = sid.Length;
                                ffsidstar = sid;
                            }
                        }
                        else
                        {
                            if (sid.Length > sidlen)
                            {
                                sidlen = sid.Length;
                                ffsidstar = sid;
                            }
                        }
                    }
                    // Sets the SID name as the connection on the graph's current extend list,
                    // which at this point holds the departure.
                    AddConnection(node.Value.Ident, graph);

                    for (int t = 0; t < ffsidstar.Points.Count(); t++)
                    {
                        // SID points carry the exit token's source text, so a speed/level suffix
                        // on the exit applies from the first SID point on.
                        var sidpoint = new ATCRoutePoint(ffsidstar.Points[t], NavPointSource.SIDPoint,
                                                         node.Next.Value.Source, "", "", node.Value.Ident);
                        // The last SID point gets a DCT connection.
                        if (t == ffsidstar.Points.Count() - 1)
                            sidpoint.Connection = "DCT";
                        graph.AddNextStep(sidpoint);

                    }
                    // The exit waypoint is added by the SID points, so it is marked Point and
                    // skipped rather than looked up again.
                    node.Value.Type = ATCElementType.SID;
                    node = node.Next;
                    node.Value.Type = ATCElementType.Point;
                    node = node.Next;
                }
                else
                {
                    //add to node list
                    node.Value.Type = ATCElementType.SID;
                    // Without a strategy the SID is only recorded; the exit token is then resolved
                    // as an ordinary point by the main loop.
                    node = node.Next;
                }
            }
        }

        /// <summary>
        /// Tries to read the token as a named, extended, absolute or user-defined point; on success
        /// adds one graph step holding every candidate position and advances the node.
        /// </summary>
        private bool CheckNavPoint(ref LinkedListNode<ATCElement> node, Graph<ATCRoutePoint> graph)
        {
            string s = node.Value.Ident;
            // Identifiers of 2 to 5 characters are tested first; absolute coordinates are always
            // longer, so the branches cannot overlap.
            if (rex_Ident.IsMatch(s)) //FIV
            {
                // Flight-rule words can also exist as waypoint names and are left to
                // CheckFlightRules.
                if (navLookupService.IsWaypoint(s))
                {
                    //filter flight_rules falsely interpreted as point
                    if (isFlightRule(s))
                        return false;

                    //test airway 
                    IEnumerable<IATCRoutePoint> rp = null;
                    // A name that is both a waypoint and an airway is read as a point only when it
                    // is at either end of the route, sits next to DCT, or does not resolve as an
                    // airway between its neighbours and has at least one non-terminal candidate.
                    if (navLookupService.IsAirway(s))
                    {
                        bool takeasround = false;
                        if (node.Previous == null || node.Next == null)
                            takeasround = true;
                        else if (node.Previous.Value.Ident == "DCT" || node.Next.Value.Ident == "DCT")
                            takeasround = true;
                        else
                        {
                            // A flight rule between the previous point and this token is skipped
                            // so the airway entry is the point before the rule.
                            string firstnodeafter = node.Previous.Value.Ident;
                            if (node.Previous.Value.Type == ATCElementType.Rule)
                                if (node.Previous.Previous != null)
                                    firstnodeafter = node.Previous.Previous.Value.Ident;

                            if (ResolveAirway(node.Value.Ident, firstnodeafter, node.Next.Value.Ident).Count() == 0)
                            {
                                rp = navLookupService.GetNavPoint(s);
                                if (rp != null)
                                {
                                    foreach (var avgpoint in rp)
                                    {
                                        if (avgpoint.Type != NavPointType.Terminal)
                                        {
                                            takeasround = true;
                                            break;
                                        }
                                    }
                                }
                            }
                        }
                        // Returning false here leaves the token to CheckAirway.
                        if (!takeasround)
                            return false;
                    }
                    // Reuses the lookup made during the airway test when there was one.
                    if (rp == null)
                        rp = navLookupService.GetNavPoint(s);
                    if (rp == null)
                        throw ATCRouteException.NAVPointExceptionPointNotFound(s);
                    if (rp.Count() == 0)
                        throw ATCRouteException.NAVPointExceptionPointNotFound(s);

                    // Every point with this name becomes an alternative in one step; the Graph's
                    // shortest path later picks among them.
                    List<ATCRoutePoint> nextStep = new List<ATCRoutePoint>();
                    foreach (var point in rp)
                    {
                        ATCRoutePoint atcroutepoint = new ATCRoutePoint(point, NavPointSource.Waypoint, node.Value.Source, "", "", "DCT");
                        nextStep.Add(atcroutepoint);
                    }
                    graph.AddNextStep(nextStep);
                    node.Value.Type = ATCElementType.Point;
                    node = node.Next;
                    return true;
                }
                return false;
            }
            else if (rex_IdentEx.IsMatch(s)) //FIV010030
            {
                // FIV010030 resolves FIV, then offsets it by 010 and 030, the three-digit parts of
                // the trailing six digits.
                var waypoint = rex_sixd.Replace(s, string.Empty);
                if (navLookupService.IsWaypoint(waypoint))
                {
                    var rp = navLookupService.GetNavPoint(waypoint);
                    if (rp == null)
                        throw ATCRouteException.NAVPointExceptionExtendedPointNotFound(waypoint);
                    if (rp.Count() == 0)
                        throw ATCRouteException.NAVPointExceptionExtendedPointNotFound(waypoint);
                    var add = rex_sixd.Match(s).Value;
                    int degree = int.Parse(add.Substring(0, 3));
                    int distance = int.Parse(add.Substring(3, 3));
                    List<ATCRoutePoint> nextStep = new List<ATCRoutePoint>();
                    foreach (var point in rp)
                    {
                        ATCRoutePoint atcroutepoint = new ATCRoutePoint(point, NavPointSource.WaypointEx, node.Value.Source, "", "", "DCT");
                        // The identifier keeps the full token so the offset point stays
                        // distinguishable from the plain waypoint.
                        atcroutepoint.Identifier = s;
                        Extendpoint(atcroutepoint, degree, distance);
                        nextStep.Add(atcroutepoint);
                    }
                    graph.AddNextStep(nextStep);
                    node.Value.Type = ATCElementType.Point;
                    node = node.Next;
                    return true;
                }
                return false;
            }
            else if (rex_Point.IsMatch(s))
            {
                // Latitude digits must be 2, 4 or 6 long and longitude exactly one digit longer;
                // 4620N00805W passes, while 462N00805W throws a format error instead of returning
                // false.
                var latstring = rex_P_LatN.Match(s).Value;
                latstring = latstring.Replace("N", string.Empty);
                var lonstring = rex_P_LonW.Match(s).Value;
                lonstring = lonstring.Replace("W", string.Empty);
                if (latstring.Length % 2 == 0 && lonstring.Length == (latstring.Length + 1))
                {
                    var point = ToLatLon(latstring, lonstring);
                    point.Identifier = s;
                    // ToLatLon returns positive values, so west longitude is negated here; the S
                    // branches negate latitude the same way.
                    point.Lon = -point.Lon; //Sort of Hacky
                    point.Source = NavPointSource.Absolute;
                    point.ATCSource = node.Value.Source;
                    point.Connection = "DCT";
                    graph.AddNextStep(point);
                    node.Value.Type = ATCElementType.Point;
                    node = node.Next;
                    return true;
                }
                throw ATCRouteException.NAVPointExceptionWrongAbsoluteFormat(s);
            }
            else if (rex_Point2.IsMatch(s))
            {
                var latstring = rex_P_LatN.Match(s).Value;
                latstring = latstring.Replace("N", string.Empty);
                var lonstring = rex_P_LonE.Match(s).Value;
                lonstring = lonstring.Replace("E", string.Empty);
                if (latstring.Length % 2 == 0 && lonstring.Length == (latstring.Length + 1))
                {
                    var point = ToLatLon(latstring, lonstring);
                    point.Identifier = s;
                    point.Source = NavPointSource.Absolute;
                    point.ATCSource = node.Value.Source;
                    point.Connection = "DCT";
                    graph.AddNextStep(point);
                    node.Value.Type = ATCElementType.Point;
                    node = node.Next;
                    return true;
                }
                throw ATCRouteException.NAVPointExceptionWrongAbsoluteFormat(s);
            }
            else if (rex_Point3.IsMatch(s))
            {
                var latstring = rex_P_LatS.Match(s).Value;
                latstring = latstring.Replace("S", string.Empty);
                var lonstring = rex_P_LonW.Match(s).Value;
                lonstring = lonstring.Replace("W", string.Empty);
                if (latstring.Length % 2 == 0 && lonstring.Length == (latstring.Length + 1))
                {
                    var point = ToLatLon(latstring, lonstring);
                    point.Identifier = s;
                    point.Lat = -point.Lat;
                    point.Lon = -point.Lon;
                    point.Source = NavPointSource.Absolute;
                    point.ATCSource = node.Value.Source;
                    point.Connection = "DCT";
                    graph.AddNextStep(point);
                    node.Value.Type = ATCElementType.Point;
                    node = node.Next;
                    return true;
                }
                throw ATCRouteException.NAVPointExceptionWrongAbsoluteFormat(s);
            }
            else if (rex_Point4.IsMatch(s))
            {
                var latstring = rex_P_LatS.Match(s).Value;
                latstring = latstring.Replace("S", string.Empty);
                var lonstring = rex_P_LonE.Match(s).Value;
                lonstring = lonstring.Replace("E", string.Empty);
                if (latstring.Length % 2 == 0 && lonstring.Length == (latstring.Length + 1))
                {
                    var point = ToLatLon(latstring, lonstring);
                    point.Identifier = s;
                    point.Lat = -point.Lat;
                    point.Source = NavPointSource.Absolute;
                    point.ATCSource = node.Value.Source;
                    point.Connection = "DCT";
                    graph.AddNextStep(point);
                    node.Value.Type = ATCElementType.Point;
                    node = node.Next;
                    return true;
                }
                throw ATCRouteException.NAVPointExceptionWrongAbsoluteFormat(s);
            }
            else if (rex_UserDefinedPoint.IsMatch(s)) //*FIV
            {
                // User-defined points go through their own lookup; an asterisk name not known
                // there returns false and ends as an unknown element.
                if (navLookupService.IsUserDefinedWaypoint(s))
                {
                    var rp = navLookupService.GetUserDefinedWaypoint(s);
                    if (rp == null)
                        throw ATCRouteException.UserDefinedNAVPointExceptionPointNotFound(s);
                    if (rp.Count() == 0)
                        throw ATCRouteException.UserDefinedNAVPointExceptionPointNotFound(s);

                    List<ATCRoutePoint> nextStep = new List<ATCRoutePoint>();
                    foreach (var point in rp)
                    {
                        ATCRoutePoint atcroutepoint = new ATCRoutePoint(point, NavPointSource.Waypoint, node.Value.Source, "", "", "DCT");
                        nextStep.Add(atcroutepoint);
                    }
                    graph.AddNextStep(nextStep);
                    node.Value.Type = ATCElementType.Point;
                    node = node.Next;
                    return true;
                }
                return false;
            }

            return false;
        }

        private void CoordinateToDegrees(double coordinate, out int degrees, out int minutes)
        {
            int seconds;
            CoordinateToDegrees(coordinate, out degrees, out minutes, out seconds);
        }

        private void CoordinateToDegrees(double coordinate, out int degrees)
        {
            int minutes, seconds;
            CoordinateToDegrees(coordinate, out degrees, out minutes, out seconds);
        }

        private void CoordinateToDegrees(double c, out int d, out int m, out int s)
        {
            d = 0;
            m = 0;
            s = 0;
        }

        /// <summary>
        /// Builds a point from digit strings of degrees, degrees-minutes or
        /// degrees-minutes-seconds; 4620 and 00805 give 46 + 20/60 ≈ 46.333 and 8 + 5/60 ≈ 8.083.
        /// </summary>
        private ATCRoutePoint ToLatLon(string s1, string s2)
        {
            ATCRoutePoint ret = new ATCRoutePoint();
            ret.Identifier = "";
            // Lengths other than 2, 4 and 6 are never passed because the callers check the length
            // first.
            if (s1.Length == 2)
            {
                ret.Lat = int.Parse(s1);
                ret.Lon = int.Parse(s2);
            }
            if (s1.Length == 4)
            {
                ret.Lat = int.Parse(s1.Substring(0, 2)) + int.Parse(s1.Substring(2, 2)) / 60.0;
                ret.Lon = int.Parse(s2.Substring(0, 3)) + int.Parse(s2.Substring(3, 2)) / 60.0;
            }
            if (s1.Length == 6)
            {
                ret.Lat = int.Parse(s1.Substring(0, 2)) + int.Parse(s1.Substring(2, 2)) / 60.0 + int.Parse(s1.Substring(4, 2)) / 3600.0;
                ret.Lon = int.Parse(s2.Substring(0, 3)) + int.Parse(s2.Substring(3, 2)) / 60.0 + int.Parse(s2.Substring(5, 2)) / 3600.0;
            }

            return ret;
        }

        /// <summary>
        /// Expands an airway token into the segment between the point before it and the point after
        /// it, replacing the step that held the entry point.
        /// </summary>
        private bool CheckAirway(ref LinkedListNode<ATCElement> node, Graph<ATCRoutePoint> graph)
        {
            if (navLookupService.IsAirway(node.Value.Ident))
            {
                // An airway needs a point on each side, and a preceding initial speed/level group
                // counts as no point.
                if (node.Next == null)
                    throw ATCRouteException.AWYExceptionAirwayAtEnd();
                if (node.Previous == null)
                    throw ATCRouteException.AWYExceptionAirwayAtStart();
                if (node.Previous.Value.Type == ATCElementType.InitialFLSpeed)
                    throw ATCRouteException.AWYExceptionAirwayAtStart();

                // A flight rule before the airway is skipped to find the entry point; a rule with
                // nothing before it counts as no entry.
                var firstnodeafter = node.Previous.Value.Ident;
                if (node.Previous.Value.Type == ATCElementType.Rule)
                {
                    if (node.Previous.Previous != null)
                        firstnodeafter = node.Previous.Previous.Value.Ident;
                    else
                        throw ATCRouteException.AWYExceptionAirwayAtStart();
                }

                var awy = ResolveAirway(node.Value.Ident, firstnodeafter, node.Next.Value.Ident);
                if (awy.Count() == 0)
                {
                    throw ATCRouteException.AWYExceptionDoNotConnect(node.Value.Ident, node.Previous.Value.Ident, node.Next.Value.Ident);
                }

                // The point is read before RemoveLastStep so its source, level, speed and rule can
                // be copied onto the airway's first point.
                var awyexitpoint = GetLastPoint(graph);
                // All candidates of the entry step are dropped; each airway segment brings its own
                // entry point.
                graph.RemoveLastStep();
                List<List<ATCRoutePoint>> stepbrothers = new List<List<ATCRoutePoint>>();
                // Each matching airway becomes one alternative point list in a single step, e.g.
                // FIV UN869 BADEP adds FIV…BADEP once per airway found.
                foreach (var airway in awy)
                {
                    List<ATCRoutePoint> stepbrother = new List<ATCRoutePoint>();
                    foreach (var awypoint in airway.Points)
                    {
                        ATCRoutePoint atcroutepoint = new ATCRoutePoint(awypoint, NavPointSource.Airway, node.Value.Source, "", "", node.Value.Ident);
                        stepbrother.Add(atcroutepoint);

                    }

                    stepbrother.First().Source = NavPointSource.AirwayConnectorPoint;
                    stepbrother.First().ATCSource = awyexitpoint.ATCSource;
                    stepbrother.First().FL = awyexitpoint.FL;
                    stepbrother.First().Speed = awyexitpoint.Speed;
                    stepbrother.First().FlightRule = awyexitpoint.FlightRule;

                    // The exit point takes the next token's source text so its speed/level suffix
                    // is still read later.
                    stepbrother.Last().Source = NavPointSource.AirwayConnectorPoint;
                    stepbrother.Last().ATCSource = node.Next.Value.Source;
                    stepbrother.Last().Connection = "DCT";
                    stepbrothers.Add(stepbrother);
                }
                graph.AddNextStep(stepbrothers);
                // Checked after the graph is changed; the exception still ends the whole resolve.
                if (node.Value.Source.Length > node.Value.Ident.Length)
                    throw ATCRouteException.AWYExceptionSpeedandLevelChangeNotAllowed(node.Value.Ident);
                // The exit token is consumed here as a Point, so it is not looked up again.
                node.Value.Type = ATCElementType.Airway;
                node = node.Next;
                node.Value.Type = ATCElementType.Point;
                node = node.Next;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Accepts a STAR only as the last token; when the strategy is not None, the previous
        /// point's step is replaced by the chosen STAR's points.
        /// </summary>
        private bool CheckStar(ref LinkedListNode<ATCElement> node, string dest, SidStarInfo sidstar, Graph<ATCRoutePoint> graph)
        {
            if (navLookupService.IsSTAR(node.Value.Ident, dest))
            {
                if (node.Previous == null)
                    throw ATCRouteException.STARExceptionATCCannotBeginWithSTAR();

                // A STAR name before the end returns false so later checks can read it as a point
                // or airway.
                if (node.Next != null)
                    return false;

                // The preceding token is the STAR entry; no matching procedure also returns false
                // rather than throwing.
                IEnumerable<IPath> stars = navLookupService.GetStar(node.Value.Ident, node.Previous.Value.Ident, dest, sidstar.DestRW);
                if (stars.Count() == 0)
                    return false;
                // Selection follows SidStrategey, with the same shortest or longest rule as
                // CheckSID.
                if (sidstar.SidStrategey != SidStarStrategyType.None)
                {
                    var ffstar = stars.First();
                    double starlen = stars.First().Length;
                    foreach (var star in stars)
                    {
                        if (sidstar.SidStrategey == SidStarStrategyType.Shortest)
                        {
                            if (star.Length < starlen)
                            {
                                starlen = star.Length;
                                ffstar = star;
                            }
                        }
                        else
                        {
                            if (star.Length > starlen)
                            {
                                starlen = star.Length;
                                ffstar = star;
                            }
                        }
                    }

                    // The entry point's step is removed before the STAR points are added.
                    graph.RemoveLastStep();

                    for (int t = 0; t < ffstar.Points.Count(); t++)
                    {
                        var starpoint = new ATCRoutePoint(ffstar.Points[t], NavPointSource.STARPoint, node.Value.Source, "", "", node.Value.Ident);
                        graph.AddNextStep(starpoint);
                    }

                    node.Value.Type = ATCElementType.STAR;
                    node = node.Next;
                }
                else
                {
                    //add to node list
                    node.Value.Type = ATCElementType.STAR;
                    // Without a strategy the STAR is only recorded; the last graph point before
                    // the destination stays the entry point.
                    node = node.Next;
                }
                return true;
            }
            return false;
        }

        /// <summary>
        /// Accepts DCT tokens without adding graph points, since points are added with a DCT
        /// connection by default.
        /// </summary>
        private bool CheckDCT(ref LinkedListNode<ATCElement> node, Graph<ATCRoutePoint> graph)
        {
            if (node.Value.Ident == "DCT")
            {
                if (node.Previous != null)
                {
                    if (node.Previous.Value.Ident == "DCT")
                        throw ATCRouteException.DCTExceptionCannotFollowDCT();
                }

                // Source longer than Ident means stripATCElement removed a suffix, which DCT may
                // not carry.
                if (node.Value.Source.Length > node.Value.Ident.Length)
                    throw ATCRouteException.DCTExceptionSpeedandLevelChangeNotAllowed();

                node.Value.Type = ATCElementType.DCT;
                node = node.Next;

                return true;
            }
            return false;
        }

        /// <summary>
        /// Sets the rule on the points of the graph's current extend list, the same list
        /// GetLastPoint reads.
        /// </summary>
        private void AddFlightrule(string rule, Graph<ATCRoutePoint> graph)
        {
            foreach (var point in graph.BuildExtendList())
            {
                point.Value.FlightRule = rule;
            }
        }

        /// <summary>
        /// Stores the whole STAY token on the points of the current extend list.
        /// </summary>
        private void AddStay(string stay, Graph<ATCRoutePoint> graph)
        {
            foreach (var point in graph.BuildExtendList())
            {
                point.Value.StayInfo = stay;
            }
        }

        /// <summary>
        /// Sets the connection on the points of the current extend list.
        /// </summary>
        private void AddConnection(string connection, Graph<ATCRoutePoint> graph)
        {
            foreach (var point in graph.BuildExtendList())
            {
                point.Value.Connection = connection;
            }
        }

        private void AppendInfo(string info, Graph<ATCRoutePoint> graph)
        {
            foreach (var point in graph.BuildExtendList())
            {
                point.Value.ATCSource = point.Value.ATCSource + " " + info;
            }
        }

        /// <summary>
        /// Returns the first entry of the extend list, or a new empty point when the graph has
        /// none.
        /// </summary>
        private ATCRoutePoint GetLastPoint(Graph<ATCRoutePoint> graph)
        {
            var points = graph.BuildExtendList();
            if (points.Count > 0)
                return points[0].Value;
            else
                return new ATCRoutePoint();
        }

        /// <summary>
        /// The four words that the route treats as flight-rule tokens.
        /// </summary>
        private bool isFlightRule(string s)
        {
            if (s == "VFR" || s == "IFR" || s == "OAT" || s == "GAT")
                return true;
            return false;
        }
        /// <summary>
        /// Applies a flight-rule token to the point just added; it must directly follow a token
        /// typed Point.
        /// </summary>
        private bool CheckFlightRules(ref LinkedListNode<ATCElement> node, Graph<ATCRoutePoint> graph)
        {
            if (isFlightRule(node.Value.Ident))
            {
                if (node.Previous == null)
                    throw ATCRouteException.FRExceptionMustFollowPoint();

                if (node.Previous.Value.Type != ATCElementType.Point)
                    throw ATCRouteException.FRExceptionMustFollowPoint();

                if (node.Value.Source.Length > node.Value.Ident.Length)
                    throw ATCRouteException.FRExceptionFRSpeedandLevelChangeNotAllowed();

                AddFlightrule(node.Value.Ident, graph);
                node.Value.Type = ATCElementType.Rule;
                node = node.Next;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Validates a STAY token of exactly ten characters, e.g. STAY1/0130: STAY, one digit, a
        /// slash and four digits.
        /// </summary>
        private bool CheckStay(ref LinkedListNode<ATCElement> node, Graph<ATCRoutePoint> graph)
        {
            // Guards the four-character Substring below for short tokens.
            if (node.Value.Ident.Length < 4)
                return false;

            if (node.Value.Ident.Substring(0, 4) == "STAY")
            {
                if (node.Previous == null)
                    throw ATCRouteException.STAYExceptionATCCannotStartWithStay();

                if (node.Value.Ident.Length != 10)
                    throw ATCRouteException.STAYExceptionFormatNumberOfChars(node.Value.Ident);
                if (!Char.IsDigit(node.Value.Ident, 4))
                    throw ATCRouteException.STAYExceptionFormatExpectingDigit(node.Value.Ident);
                if (node.Value.Ident[5] != '/')
                    throw ATCRouteException.STAYExceptionFormatExpectingSlash(node.Value.Ident);
                if (!(Char.IsDigit(node.Value.Ident, 6) && Char.IsDigit(node.Value.Ident, 7) && Char.IsDigit(node.Value.Ident, 8) && Char.IsDigit(node.Value.Ident, 9)))
                    throw ATCRouteException.STAYExceptionFormatExpectingTime(node.Value.Ident);

                // A STAY may follow a point or a flight rule, and adds its text to the current
                // extend list.
                if (node.Previous.Value.Type != ATCElementType.Point && node.Previous.Value.Type != ATCElementType.Rule)
                    throw ATCRouteException.STAYExceptionStayMustFollowPointOrFR(node.Previous.Value.Ident);
                // A token like STAY1/0130/N0450F350 is stripped to STAY1/0130, so the longer
                // source is rejected.
                if (node.Value.Source.Length > node.Value.Ident.Length)
                    throw ATCRouteException.STAYExceptionSpeedandLevelChangeNotAllowed();

                AddStay(node.Value.Ident, graph);
                node.Value.Type = ATCElementType.Stay;
                node = node.Next;
                return true;

            }

            return false;
        }

        /// <summary>
        /// Fixed cost per point type: VHF and unknown 0, waypoint 10, NDB 20, terminal 40; passed
        /// to the Graph together with GCD.
        /// </summary>
        private double NavPointPenalty(ATCRoutePoint point)
        {
            double ret = 0;

            switch (point.Type)
            {
                case NavPointType.Unknown:
                    ret = 0;
                    break;
                case NavPointType.VHF:
                    ret = 0;
                    break;
                case NavPointType.Waypoint:
                    ret = 10;
                    break;
                case NavPointType.NDB:
                    ret = 20;
                    break;
                case NavPointType.Terminal:
                    ret = 40;
                    break;
                default:
                    break;

            }

            return ret;
        }

        /// <summary>
        /// Overloads fill missing initial level and speed with empty strings and a default
        /// SidStarInfo.
        /// </summary>
        public ATCRoute ResolveATCRoute(string dep, string dest, string atcRoute)
        {
            SidStarInfo sidstar = new SidStarInfo();
            return ResolveATCRoute(dep, dest, atcRoute, "", "", sidstar);
        }
        public ATCRoute ResolveATCRoute(string dep, string dest, string atcRoute, string initialFlightlevel)
        {
            SidStarInfo sidstar = new SidStarInfo();
            return ResolveATCRoute(dep, dest, atcRoute, initialFlightlevel, "", sidstar);
        }

        public ATCRoute ResolveATCRoute(string dep, string dest, string atcRoute, string initialFlightlevel, string initialSpeed)
        {
            SidStarInfo sidstar = new SidStarInfo();
            return ResolveATCRoute(dep, dest, atcRoute, initialFlightlevel, initialSpeed, sidstar);
        }

        public ATCRoute ResolveATCRoute(string dep, string dest, string atcRoute, SidStarInfo sidstar)
        {
            return ResolveATCRoute(dep, dest, atcRoute, "", "", sidstar);
        }
        public ATCRoute ResolveATCRoute(string dep, string dest, string atcRoute, string initialFlightlevel, SidStarInfo sidstar)
        {
            return ResolveATCRoute(dep, dest, atcRoute, initialFlightlevel, "", sidstar);
        }

        /// <summary>
        /// Validates input, builds the graph from the route tokens, takes its shortest path and
        /// then fills level, speed and distances along it.
        /// </summary>
        public ATCRoute ResolveATCRoute(string dep, string dest, string atcRoute, string initialFlightlevel, string initialSpeed, SidStarInfo sidstar)
        {
            if (string.IsNullOrWhiteSpace(dep))
                throw ATCRouteException.ATCExceptionNoDeparture();

            if (string.IsNullOrWhiteSpace(dest))
                throw ATCRouteException.ATCExceptionNoDestination();

            if (string.IsNullOrWhiteSpace(atcRoute))
                throw ATCRouteException.ATCExceptionNoATCString();

            IATCRoutePoint depairport = navLookupService.GetAirport(dep);
            if (depairport == null)
                throw ATCRouteException.ATCExceptionDepartureNotFound(dep);
            // The departure carries the initial level and speed and connects onward by DCT.
            ATCRoutePoint dp = new ATCRoutePoint(depairport, NavPointSource.Departure, "", initialFlightlevel, initialSpeed, "DCT");

            IATCRoutePoint destairport = navLookupService.GetAirport(dest);
            if (destairport == null)
                throw ATCRouteException.ATCExceptionDestinationNotFound(dest);
            ATCRoutePoint ds = new ATCRoutePoint(destairport, NavPointSource.Destination, "", initialFlightlevel, initialSpeed);

            // Distance and penalty functions are fixed per graph.
            Graph<ATCRoutePoint> routefilter = new Graph<ATCRoutePoint>(GCD, NavPointPenalty);
            // Line breaks become spaces so multi-line routes split the same way.
            string atcroutestring = atcRoute.Replace("\r", " ").Replace("\n", " ");

            // The SID and STAR names are added as extra tokens only when their strategy is not
            // None, so CheckSID and CheckStar see them at the ends.
            if (sidstar != null)
            {
                if (sidstar.SidStrategey != SidStarStrategyType.None)
                    atcroutestring = sidstar.SID + " " + atcroutestring;
                if (sidstar.StarStrategy != SidStarStrategyType.None)
                    atcroutestring = atcroutestring + " " + sidstar.STAR;
            }

            // Only spaces separate tokens; repeated spaces yield no empty tokens.
            string[] atcstrings = atcroutestring.Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            // With no tokens the route is just the two airports, with no graph search.
            if (atcstrings.Length == 0)
            {
                ATCRoute tmpr = new ATCRoute();
                tmpr.Add(dp);
                tmpr.Add(ds);
                return tmpr;
            }

            // The departure must be the first step so the first token's checks can see it as the
            // previous point.
            routefilter.AddNextStep(dp);

            LinkedList<ATCElement> atcelements = new LinkedList<ATCElement>();
            foreach (var s in atcstrings)
            {
                // Ident is the stripped form used for lookups; Source keeps the original text for
                // suffix parsing and the rebuilt route string.
                ATCElement element = new ATCElement();
                element.Ident = stripATCElement(s);
                element.Source = s;
                element.Type = ATCElementType.Empty;
                atcelements.AddLast(element);
            }
            LinkedListNode<ATCElement> eat = atcelements.First;
            string init_fl = initialFlightlevel;
            string init_speed = initialSpeed;
            // Local copies are updated so the caller's arguments are only a default overridden by
            // a leading speed/level group.
            CheckInitialSpeedAndFlightLevel(ref eat, ref init_speed, ref init_fl);
            // A VFR level from the leading group becomes a VFR rule on the departure and no level.
            if (init_fl == "VFR")
                //interpret initial level as VFR only and delete it
            {
                AddFlightrule("VFR", routefilter);
                init_fl = "";
            }

            // Runs once before the loop because a SID is only valid at the start.
            CheckSID(ref eat, dep, sidstar, routefilter);
            while (eat != null)
            {
                // Order matters: STAR first so a final STAR name is not taken as a point, then
                // points before DCT, rules, airways and STAY; a token none of them claims aborts
                // with its original text.
                if (!CheckStar(ref eat, dest, sidstar, routefilter))
                    if (!CheckNavPoint(ref eat, routefilter))
                        if (!CheckDCT(ref eat, routefilter))
                            if (!CheckFlightRules(ref eat, routefilter))
                                if (!CheckAirway(ref eat, routefilter))
                                    if (!CheckStay(ref eat, routefilter))
                                        throw ATCRouteException.ATCExceptionUnknownElement(eat.Value.Source);
            }
            // The destination is the last step, so every path ends there.
            routefilter.AddNextStep(ds);
            var path = routefilter.ShortestPath();

            ATCRoute ret = new ATCRoute();

            for (int t = 0; t < path.Count(); t++)
            {
                string rule = string.Empty;
                // Speed and level carry forward: each point gets the last values set by its own or
                // an earlier suffix, e.g. F350 at the departure and FIV/N0450F370 make FIV and
                // later points F370 at N0450.
                getSpeedAndFlightlevel(path[t].ATCSource, ref init_speed, ref init_fl, ref rule);
                // A VFR suffix on a point already marked IFR is a conflict; otherwise the point
                // becomes VFR and the level is cleared.
                if (rule == "VFR")
                {
                    if (path[t].FlightRule == "IFR")
                        throw ATCRouteException.FRExceptionFRRuleConflict();
                    path[t].FlightRule = rule;
                    init_fl = string.Empty;
                }
                // The destination always gets empty level and speed.
                if (t == path.Count() - 1) //Last Destination Waypoint
                {
                    init_fl = string.Empty;
                    init_speed = string.Empty;
                }
                path[t].FL = init_fl;
                path[t].Speed = init_speed;
                // Once a VFR point is passed, later points get no level until a suffix sets one
                // again.
                if (path[t].FlightRule == "VFR")
                    init_fl = string.Empty;
                if (t > 0)
                {
                    // Leg distance to the previous path point plus a running total; the first
                    // point has both set to 0.
                    double dist = GCD(path[t - 1], path[t]);
                    path[t].Distance_previous = dist;
                    path[t].Distance_accumulated = path[t - 1].Distance_accumulated + dist;
                }
                else
                {
                    path[t].Distance_previous = 0;
                    path[t].Distance_accumulated = 0;
                }
                ret.Add(path[t]);
            }

            var fixedRouteString = string.Empty;
            // Rebuilds the route text from the original tokens, e.g. FIV 4620N00805E becomes FIV
            // DCT 4620N00805E.
            for (var node = atcelements.First; node != null; node = node.Next)
            {
                switch (node.Value.Type)
                {
                    case ATCElementType.Point:
                        if (node.Previous != null)
                        {
                            var prevType = node.Previous.Value.Type;
                            // DCT is added only between a point and a preceding point or rule;
                            // after an airway, SID or DCT the link is already written.
                            if(prevType == ATCElementType.Point || prevType == ATCElementType.Rule)
                                fixedRouteString += "DCT "; 
                        }
                        fixedRouteString += node.Value.Source + " ";
                        break;
                    case ATCElementType.Empty:
                    case ATCElementType.Airway:
                    case ATCElementType.DCT:
                    case ATCElementType.Stay:
                    case ATCElementType.SID:
                    case ATCElementType.STAR:
                    case ATCElementType.Rule:
                    case ATCElementType.InitialFLSpeed:
                        fixedRouteString += node.Value.Source + " ";
                        break;
                    case ATCElementType.Unknown:
                        fixedRouteString += node.Value.Source + " ";
                        break;
                    default:
                        fixedRouteString += node.Value.Source + " ";
                        break;
                }
            }
            // Remove white space char
            fixedRouteString = fixedRouteString.Remove(fixedRouteString.Length - 1);
            // The trailing space added after the last token is removed just above.
            ret.AddFixedRoute(fixedRouteString);
            return ret;
        }
    }
}
