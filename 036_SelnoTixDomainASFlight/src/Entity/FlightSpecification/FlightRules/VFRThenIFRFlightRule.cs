/*
 * Flight rule with short name Z that starts a filed route with DCT and an IFR change group after
 * the first waypoint. FormatOtherInfo adds an EET entry for that waypoint to item 18, using the
 * elapsed time of the matching nav event in the flight log. Flight levels are always filed as VFR,
 * and FormatSpeed caps speeds at N0180 by ordinal string comparison.
 */
using System;
using System.Linq;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.Pressure;

namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules
{
    public class VFRThenIFRFlightRule : EFlightRule
    {
        public override String FormatATCRoute(String atcRoute)
        {
            return FormatRouteString(atcRoute);
        }

        private String FormatRouteString(String atcRoute)
        {
            String returnString = atcRoute == null ? String.Empty : atcRoute.Trim();

            // A route already containing IFR is treated as formatted and left as it is, as are
            // empty routes and a bare DCT.
            if (String.IsNullOrEmpty(returnString) || returnString == "DCT" || returnString.Contains("IFR"))
            {
                return returnString;
            }

            // No N0180 cap is applied to this speed. With Speed 250 and Flightlevel 100 the group
            // becomes N0250F100.
            String speed = "N0";
            speed += Speed;

            String level = "F" + Flightlevel.ToString("D3");

            var wayPoints = returnString.Split(' ').Where(s => s != EFlightRoute.DCTString).ToList();
            if (wayPoints.Any())
            {
                String format = "{0}/{1}{2} IFR {3}";
                format = "DCT " + format;
                String startingWaypoint = wayPoints.First();
                String returnRoute = String.Empty;
                // isDCTRoute is true when the route begins with the first waypoint rather than
                // with DCT. The second flag covers a leading DCT, and the third marks a first
                // waypoint that already has a /speed-level part.
                Boolean isDCTRoute = returnString.StartsWith(startingWaypoint);
                Boolean hasDCTRouteWithGuessestimated = returnString.StartsWith("DCT " + startingWaypoint);
                Boolean hasDepartureWithGuessestimateFix = startingWaypoint.IndexOf("/", StringComparison.Ordinal) >= 0;

                // When the first waypoint already carries its group, only IFR is inserted after
                // it: DCT A/N0250F100 B becomes DCT A/N0250F100 IFR B.
                if ((isDCTRoute || hasDCTRouteWithGuessestimated) && hasDepartureWithGuessestimateFix)
                {
                    if (hasDCTRouteWithGuessestimated)
                    {
                        returnString = returnString.Substring(4);
                    }
                    returnString = startingWaypoint + " IFR" + returnString.Substring(startingWaypoint.Length);
                    if (!returnString.StartsWith("DCT "))
                    {
                        returnString = "DCT " + returnString;
                    }
                }
                else
                {
                    // Otherwise the rest of the route after the first waypoint follows a new
                    // group. A B C and DCT A B C both give DCT A/N0250F100 IFR B C. A route of
                    // just A gives DCT A/N0250F100 IFR once the trailing space is trimmed.
                    if (isDCTRoute)
                    {
                        if (!returnString.EndsWith(startingWaypoint))
                        {
                            returnRoute = returnString.Substring(startingWaypoint.Length + 1);
                        }
                    }
                    else
                    {
                        returnRoute = returnString.Substring(returnString.IndexOf(" " + startingWaypoint, StringComparison.Ordinal) + startingWaypoint.Length + 1);
                    }

                    returnString = String.Format(format, startingWaypoint, speed, level, returnRoute).Trim();
                }
            }

            returnString = Business.Logic.Aviation.Route.Parsing.RemoveCRLFFromATCString(returnString);

            return returnString;
        }

        public override String FormatOtherInfo(IFlightLog flightLog)
        {
            ASLogManager.Instance.GetLogger(typeof(VFRThenIFRFlightRule)).Debug("Formatting Other Info");

            // Without an EFlightLog linked to its specification there is no route or timing to
            // work from, so an empty string is returned.
            var eflightLog = flightLog as EFlightLog;
            if (eflightLog == null || eflightLog.Parrent == null)
            {
                ASLogManager.Instance.GetLogger(typeof(VFRThenIFRFlightRule)).Debug("flightLog is missing or not of type EFlightLog");
                return String.Empty;
            }

            var flightSpec = (EFlightSpecification)eflightLog.Parrent;
            var atcRoute = flightSpec.FlightRoute == null ? "" : flightSpec.FlightRoute.ATCRoute;
            // A route calculated in the flight log takes precedence over the specification's
            // route.
            if (!string.IsNullOrEmpty(eflightLog.CalculatedATCRoute))
            {
                atcRoute = eflightLog.CalculatedATCRoute;
            }
            var flightRoute = flightSpec.DestinationFlightRouteController.CreateFlightRoute(flightSpec.FlightRules, atcRoute);

            if (flightRoute == null || string.IsNullOrEmpty(flightRoute.ATCRouteWithoutSID))
                return string.Empty;

            // The first non-DCT token of the route without SID is the VFR-to-IFR point. Anything
            // from its slash onward is cut off, e.g. ABC/N0250F100 gives ABC.
            var firstWayPoint = flightRoute.ATCRouteWithoutSID.Split(' ')
              .Where(w => w != EFlightRoute.DCTString)
              .FirstOrDefault();
            if (!string.IsNullOrEmpty(firstWayPoint) && firstWayPoint.IndexOf("/", StringComparison.Ordinal) > 0)
            {
                firstWayPoint = firstWayPoint.Substring(0, firstWayPoint.IndexOf("/", StringComparison.Ordinal));
            }
            if (string.IsNullOrEmpty(firstWayPoint))
                return string.Empty;

            // Nav events are matched by waypoint id, ignoring case under the current culture.
            var navEvents = eflightLog.NavEvents
                .Where(n => n.NAVPosition != null && n.NAVPosition.WayPoint != null && n.NAVPosition.WayPoint.Id != null)
                .Select(n => n)
                .Where(p => p.NAVPosition.WayPoint.Id.Equals(firstWayPoint, StringComparison.CurrentCultureIgnoreCase));

            if (navEvents.Any())
            {
                var navEvent = navEvents.First();
                // If item 18 already mentions the waypoint id, it is returned unchanged, so no
                // duplicate EET entry is added.
                if (flightSpec.ATCItem18.ToString().Contains(navEvent.NAVPosition.WayPoint.Id))
                {
                    return flightSpec.ATCItem18.ToString();
                }

                // Elapsed time is written as the TimeSpan's hours then minutes, two digits each:
                // an entry at 10:25 after a 10:00 departure gives 0025.
                TimeSpan offsetTime = navEvent.EntryTime - eflightLog.Parrent.DepartureTime;
                string offsetTimeString = offsetTime.Hours.ToString().PadLeft(2, '0') + offsetTime.Minutes.ToString().PadLeft(2, '0');
                var searchString = @"EET/";
                var format = searchString + "{0}{1} ";
                // An existing EET/ is extended in place, so EET/XYZ0100 becomes EET/ABC0025
                // XYZ0100. Otherwise EET/ABC0025 is appended after a space.
                return flightSpec.ATCItem18.ToString().Contains(searchString)
                  ? flightSpec.ATCItem18.ToString().Replace(searchString, String.Format(format, navEvent.NAVPosition.WayPoint.Id, offsetTimeString))
                  : String.Format("{0} " + searchString + "{1}{2}", flightSpec.ATCItem18.ToString(), navEvent.NAVPosition.WayPoint.Id, offsetTimeString);
            }

            // Reaching here means the first waypoint has no nav event in the log. That is raised
            // as an exception rather than filing without an EET entry.
            throw new Exception(String.Format("Unable to find waypoint with name: {0} in flight data", firstWayPoint));
        }

        public override String FormatFlightLevel(ASFlightLevel flightLevel)
        {
            // VFR is filed in place of any level, and the level argument is ignored.
            return "VFR";
        }

        public override String FormatFlightLevel(ASFlightLevel flightLevel, FilingFlightLevelUnit flightLevelUnit)
        {
            return "VFR";
        }

        public override String FormatSpeed(String speed)
        {
            const String limitSpeedString = "N0180";
            // With ordinal comparison, N0250 is capped to N0180 and N0150 is kept.
            if (String.Compare(speed, limitSpeedString, StringComparison.Ordinal) > 0)
            {
                speed = limitSpeedString;
            }

            return speed;
        }

        public override IEFlightRules Clone()
        {
            return new VFRThenIFRFlightRule { Speed = Speed, Flightlevel = Flightlevel };
        }

        public override String ShortName => "Z";

        public VFRThenIFRFlightRule() { }
    }

}
