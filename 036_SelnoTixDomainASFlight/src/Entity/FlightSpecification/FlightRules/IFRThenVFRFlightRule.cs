/*
 * Flight rule with short name Y that ends a filed route in a VFR change group. FormatATCRoute
 * rewrites the route so its last waypoint carries a speed/VFR group followed by DCT, with the
 * filed speed capped at N0180. The level formatters produce S, F or A groups, and FormatOtherInfo
 * returns the parent specification's item 18 unchanged.
 */
using System;
using System.Linq;
using System.Text.RegularExpressions;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.Pressure;

namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules
{
    public class IFRThenVFRFlightRule : EFlightRule
    {
        public override String FormatATCRoute(String atcRoute)
        {
            return FormatRouteString(atcRoute);
        }

        private String FormatRouteString(String atcRoute)
        {
            String returnString = atcRoute == null ? String.Empty : atcRoute.Trim();

            // An empty route or a bare DCT has no waypoint to attach a change group to and is
            // returned as is.
            if (String.IsNullOrEmpty(returnString) || returnString == "DCT")
            {
                return returnString;
            }

            String baseSpeed = "N0" + Speed;

            // The cap compares strings ordinally, which matches numeric order only when both
            // strings have the same length. Speed 250 gives N0250, which is greater than N0180, so
            // N0180 is used; Speed 150 keeps N0150.
            const String limitSpeedString = "N0180";
            String speed = String.Compare(baseSpeed, limitSpeedString, StringComparison.Ordinal) > 0 ? limitSpeedString : baseSpeed;

            // A route that already holds VFR only has its existing change group rewritten with the
            // capped speed. With Speed 250, ABC N0250F100 VFR DEF becomes ABC N0180VFR DEF. This
            // path returns before CR/LF removal.
            if (returnString.Contains("VFR"))
            {
                returnString = Regex.Replace(returnString, @"[N|M|K]\d{3,4}\s?(([F|S]\d{3,4})|(VFR)) VFR ", $"{speed}VFR ");
                returnString = Regex.Replace(returnString, @"[N|M|K]\d{3,4}\s?VFR", $"{speed}VFR");
                // A trailing VFR group gets a following DCT.
                if (returnString.EndsWith("VFR"))
                {
                    returnString += " DCT";
                }

                return returnString;
            }

            // Otherwise the change group is attached to the last non-DCT token; the examples below
            // use Speed 250.
            var wayPoints = returnString.Split(' ').Where(s => s != EFlightRoute.DCTString).ToList();
            if(wayPoints.Any())
            {
                String format = "{0}/{1}VFR DCT";
                String lastWayPoint = wayPoints.Last();

                // A last waypoint carrying its own group has that group replaced, so A B/N0250F100
                // gives A B/N0180VFR DCT. A plain last waypoint, as in A B, becomes A B/N0180VFR
                // DCT.
                if (returnString.EndsWith(lastWayPoint))
                {
                    if (lastWayPoint.IndexOf("/", StringComparison.Ordinal) >= 0)
                    {
                        String changedWayPoint = Regex.Replace(lastWayPoint, @"[N|M|K]\d{3,4}\s?(([F|S]\d{3,4})|(VFR))", $"{speed}VFR DCT");
                        returnString = returnString.Substring(0, returnString.LastIndexOf(lastWayPoint, StringComparison.Ordinal)) + changedWayPoint;
                    }
                    else
                    {
                        returnString = String.Format(format, returnString, speed);
                    }
                }
                else
                {
                    // Here the route ends in DCT after its last waypoint, so the trailing part is
                    // dropped first: A B DCT becomes A B/N0180VFR DCT.
                    String truncatedRouteString = returnString.Substring(0, returnString.LastIndexOf(lastWayPoint + " ", StringComparison.Ordinal) + lastWayPoint.Length);
                    returnString = String.Format(format, truncatedRouteString, speed);
                }
            }
            
            returnString = Business.Logic.Aviation.Route.Parsing.RemoveCRLFFromATCString(returnString);

            return returnString;
        }

        public override String FormatOtherInfo(IFlightLog otherInfo)
        {
            ASLogManager.Instance.GetLogger(typeof(IFRThenVFRFlightRule)).Debug("Formatting Other Info");
            // Item 18 is returned unchanged; no EET entry is added for this rule.
            return otherInfo.Parrent.ATCItem18.ToString();
        }

        public override String FormatFlightLevel(ASFlightLevel flightLevel)
        {
            string levelString   = "";
            ASLogManager.Instance.GetLogger(typeof(IFRThenVFRFlightRule)).Debug("Formatting Flightlevel");
            // Metric levels give S with four digits, e.g. 1100 becomes S1100. Others give F with
            // three digits, e.g. 95 becomes F095.
            if (flightLevel is ASMetricFlightLevel)
            {
                ASMetricFlightLevel metricLevel = flightLevel as ASMetricFlightLevel;
                levelString = $"S{metricLevel.MetricLevel:D4}";
            }
            else
            {
                levelString = $"F{flightLevel.Level:D3}";
            }
            return levelString;
        }

        public override String FormatFlightLevel(ASFlightLevel flightLevel, FilingFlightLevelUnit flightLevelUnit)
        {
            String levelString = "";
            ASLogManager.Instance.GetLogger(typeof(IFRThenVFRFlightRule)).Debug("Formatting Flightlevel using given flight level unit.");
            // PlainAltitude formats the same Level value with an A prefix. A unit not listed here
            // yields an empty string.
            switch (flightLevelUnit)
            {
                case FilingFlightLevelUnit.StandardMetric:
                    var metricLevel = flightLevel as ASMetricFlightLevel;

                    levelString = $"S{metricLevel.MetricLevel:D4}";
                    break;
                case FilingFlightLevelUnit.FlightLevel:
                    levelString = $"F{flightLevel.Level:D3}";
                    break;
                case FilingFlightLevelUnit.PlainAltitude:
                    levelString = $"A{flightLevel.Level:D3}";
                    break;
            }

            return levelString;
        }

        public override String FormatSpeed(String speed)
        {
            return speed;
        }

        public override IEFlightRules Clone()
        {
            // Only Speed and Flightlevel are copied to the new rule.
            return new IFRThenVFRFlightRule { Speed = Speed, Flightlevel = Flightlevel };
        }

        public override String ShortName => "Y";

        public IFRThenVFRFlightRule() { }
    }

}
