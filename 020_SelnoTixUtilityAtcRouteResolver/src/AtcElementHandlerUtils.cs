/*
 * Holds the static helpers shared by the element handlers, none of which keeps state. They move a
 * route point by bearing and distance, compute the great-circle distance between points, and parse
 * latitude/longitude text into a point. They also find the connector that leads to an element and
 * read the graph's current last point.
 */
using SelnoTix.Geography.Calculations;
using SelnoTix.Utility.AtcRouteResolver.Contract;
using SelnoTix.Utility.AtcRouteResolver.Graph;
using SelnoTix.Utility.AtcRouteResolver.Models;
using System;

namespace SelnoTix.Utility.AtcRouteResolver
{
    internal static class AtcElementHandlerUtils
    {
        /// <summary>
        /// Mutates the given point in place, replacing its coordinates with the offset position;
        /// distances are in the units Destination.Offset expects.
        /// </summary>
        public static void ChangePositionWithHeadingAndDistance(RoutePoint point, int degrees, int distance)
        {
            IPosition newP = Destination.Offset(new Position { Latitude = point.Latitude, Longitude = point.Longitude }, distance, degrees);

            point.Latitude = newP.Latitude;
            point.Longitude = newP.Longitude;
        }

        /// <summary>
        /// Computes the spherical great-circle distance; the result is in the same units as the
        /// radius passed to CalculateSpherical.
        /// </summary>
        public static double GetGCDistance(RoutePoint from, RoutePoint to)
        {
            Position fromPos = new Position();
            fromPos.Latitude = from.Latitude;
            fromPos.Longitude = from.Longitude;
            Position toPos = new Position { Latitude = to.Latitude, Longitude = to.Longitude };
            return GreatCircleDistance.CalculateSpherical(fromPos, toPos, 3440.0647948164146);
        }

        /// <summary>
        /// Hemisphere letters set the sign (S and W are negative) and are stripped. The latitude
        /// length alone then picks the format for both parts: 2 digits are whole degrees, 4 are
        /// degrees and minutes, and 6 add seconds, with longitude always one digit longer. For
        /// 4530N and 07315W the result is 45.5 and -73.25. Any other latitude length throws
        /// ArgumentException, and non-digit text makes int.Parse throw.
        /// </summary>
        internal static RoutePoint LatLongToPoint(string latPosStr, string longPosStr)
        {
            int latFactor = latPosStr.Contains("S") ? -1 : 1;
            int longFactor = longPosStr.Contains("W") ? -1 : 1;
            latPosStr = latPosStr.Replace("N", string.Empty).Replace("S", string.Empty);
            longPosStr = longPosStr.Replace("E", string.Empty).Replace("W", string.Empty);

            RoutePoint point = new RoutePoint();
            if (latPosStr.Length == 2)
            {
                point.Latitude = latFactor * int.Parse(latPosStr);
                point.Longitude = longFactor * int.Parse(longPosStr);
            }
            else if (latPosStr.Length == 4)
            {
                point.Latitude = latFactor * (int.Parse(latPosStr.Substring(0, 2)) + (int.Parse(latPosStr.Substring(2, 2)) / 60.0));
                point.Longitude = longFactor * (int.Parse(longPosStr.Substring(0, 3)) + (int.Parse(longPosStr.Substring(3, 2)) / 60.0));
            }
            else if (latPosStr.Length == 6)
            {
                point.Latitude = latFactor * (int.Parse(latPosStr.Substring(0, 2)) + (int.Parse(latPosStr.Substring(2, 2)) / 60.0) + (int.Parse(latPosStr.Substring(4, 2)) / 3600.0));
                point.Longitude = longFactor * (int.Parse(longPosStr.Substring(0, 3)) + (int.Parse(longPosStr.Substring(3, 2)) / 60.0) + (int.Parse(longPosStr.Substring(5, 2))) / 3600.0);
            }
            else
                throw new ArgumentException("Invalid argument for point position: lat = " + latPosStr + ", long = " + longPosStr);
            return point;
        }

        /// <summary>
        /// Walks backwards starting at the element itself and returns the ident of the first SID,
        /// airway, DCT, track or STAR element. Reaching a point first, or the start of the chain,
        /// gives DCT.
        /// </summary>
        internal static string GetConnectorIdent(AtcElement current)
        {
            string ident = "DCT";
            AtcElement prev = current;
            while (prev != null)
            {
                if (prev.Type == AtcElementType.SID || prev.Type == AtcElementType.Airway || prev.Type == AtcElementType.DCT || prev.Type == AtcElementType.Track || prev.Type == AtcElementType.STAR)
                {
                    ident = prev.Ident;
                    break;
                }
                else if (prev.Type == AtcElementType.Point)
                {
                    break;
                }
                prev = prev.Previous;
            }
            return ident;
        }

        /// <summary>
        /// Returns the value of the first node of BuildExtendList, or a new empty RoutePoint when
        /// the list is empty, so callers never get null.
        /// </summary>
        internal static RoutePoint GetLastPoint(Graph<RoutePoint> graph)
        {
            if (graph.BuildExtendList().Count > 0)
            {
                return graph.BuildExtendList()[0].Value;
            }
            return new RoutePoint();
        }
    }
}
