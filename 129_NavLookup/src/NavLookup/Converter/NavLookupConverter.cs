/*
 * Translates route points, airways and SID or STAR paths between the resolver contract types
 * (RoutePoint, PointType, PointSource, Contract.NavLookup.Airway and IPath) and the domain types
 * (IATCRoutePoint, NavPointType, NavPointSource, IAirway, IPath). The enum mappers feed the point
 * converters, and the point converters feed the airway and path converters. Every public method
 * returns null for a null input. Domain points are built as AtcRoutePoint and domain paths as
 * Path, and the Path Points setter calls back into ConvertATCRoutePoint(IATCRoutePoint) to keep a
 * resolver-side copy. The class holds no state, so its methods can be called in any order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.NavLookup;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.Utility.AtcRouteResolver.Contract;
using NavLookup.Entities;
using Contract = SelnoTix.Utility.AtcRouteResolver.Contract;

namespace NavLookup.Converter
{
    public class NavLookupConverter
    {
        /// <summary>
        /// Folds the resolver's finer point types into the domain set. VOR and NDB both become
        /// Navaid, so PointType.NDB yields NavPointType.Navaid, and any value without a case yields
        /// Unknown.
        /// </summary>
        internal static NavPointType GetNavPointType(PointType type)
        {
            switch (type)
            {
                case PointType.Airport:
                    return NavPointType.Airport;
                case PointType.Fix:
                    return NavPointType.Fix;
                case PointType.Navaid:
                    return NavPointType.Navaid;
                case PointType.VOR:
                    return NavPointType.Navaid;
                case PointType.NDB:
                    return NavPointType.Navaid;
                case PointType.Runway:
                    return NavPointType.Runway;
                default:
                    return NavPointType.Unknown;
            }
        }

        /// <summary>
        /// The domain Navaid type is split back into Vor or plain Navaid only when the point
        /// is an EVHFNavaid; any other Navaid point becomes Undefined.
        /// </summary>
        internal static PointType GetNavPointType(IATCRoutePoint atcRoutePoint)
        {
            // This is the reverse mapping. Once VOR or NDB has become Navaid, the finer type can
            // only be recovered from the runtime class of the point.
            switch (atcRoutePoint.Type)
            {
                case NavPointType.Airport:
                    return PointType.Airport;
                case NavPointType.Navaid:
                    if (atcRoutePoint is EVHFNavaid navaid)
                    {
                        // The isVOR flag gives Vor, whatever the VHF type.
                        if (navaid.isVOR)
                            return PointType.VOR;
                        return PointType.Navaid;
                    }
                    // A point whose Type is Navaid but whose class is not EVHFNavaid maps to
                    // Unknown.
                    return PointType.Unknown;
                case NavPointType.Fix:
                    return PointType.Fix;
                case NavPointType.Runway:
                    return PointType.Runway;
                default:
                    return PointType.Unknown;
            }
        }

        /// <summary>
        /// Maps the nine named sources one to one, and any value without its own case falls to
        /// Unknown.
        /// </summary>
        private static NavPointSource GetNavPointSource(PointSource source)
        {
            switch (source)
            {
                case PointSource.Area:
                    return NavPointSource.Area;
                case PointSource.Department:
                    return NavPointSource.Department;
                case PointSource.FIR:
                    return NavPointSource.FIR;
                case PointSource.Flow:
                    return NavPointSource.Flow;
                case PointSource.SID:
                    return NavPointSource.SID;
                case PointSource.Star:
                    return NavPointSource.Star;
                case PointSource.Airway:
                    return NavPointSource.Airway;
                case PointSource.Database:
                    return NavPointSource.Database;
                case PointSource.User:
                    return NavPointSource.User;
                default:
                    return NavPointSource.Unknown;
            }
        }

        /// <summary>
        /// This is the inverse of the mapping above with the same nine pairs, so a named source
        /// comes through both methods unchanged.
        /// </summary>
        private static PointSource GetNavPointSource(NavPointSource source)
        {
            switch (source)
            {
                case NavPointSource.Area:
                    return PointSource.Area;
                case NavPointSource.Department:
                    return PointSource.Department;
                case NavPointSource.FIR:
                    return PointSource.FIR;
                case NavPointSource.Flow:
                    return PointSource.Flow;
                case NavPointSource.SID:
                    return PointSource.SID;
                case NavPointSource.Star:
                    return PointSource.Star;
                case NavPointSource.Airway:
                    return PointSource.Airway;
                case NavPointSource.Database:
                    return PointSource.Database;
                case NavPointSource.User:
                    return PointSource.User;
                default:
                    return PointSource.Unknown;
            }
        }

        /// <summary>
        /// Copies each field of a resolver point into a new AtcRoutePoint, passing Type and Source
        /// through the enum mappers above. The distances are stored as given and are rounded to
        /// four places only when read back from AtcRoutePoint.
        /// </summary>
        public static IATCRoutePoint ConvertATCRoutePoint(RoutePoint atcRoutePoint)
        {
            if (atcRoutePoint == null)
                return null;
            return new AtcRoutePoint
            {
                Identifier = atcRoutePoint.Identifier,
                CruiseTable = atcRoutePoint.CruiseTable,
                FIR = atcRoutePoint.FIR,
                Lat = atcRoutePoint.Latitude,
                Lon = atcRoutePoint.Longitude,
                MagneticVariation = atcRoutePoint.MagneticVariation,
                Name = atcRoutePoint.Name,
                Type = GetNavPointType(atcRoutePoint.Type),
                ATCSource = atcRoutePoint.ATCSource,
                Connection = atcRoutePoint.Connection,
                Distance_previous = atcRoutePoint.DistanceFromPreviousPoint,
                Distance_accumulated = atcRoutePoint.AccumulatedDistance,
                FL = atcRoutePoint.FL,
                Speed = atcRoutePoint.Speed,
                Source = GetNavPointSource(atcRoutePoint.Source)
            };
        }

        /// <summary>
        /// Converts a list and drops entries that come back null. A null list, an empty list or one
        /// holding only nulls yields an empty list rather than null.
        /// </summary>
        private

 static IEnumerable<IATCRoutePoint> ConvertToAtcRoutePoints(List<RoutePoint> routePoints)
        {
            if (routePoints == null || !routePoints.Any())
                return new List<IATCRoutePoint>();
            var atcRoutePoints = new List<IATCRoutePoint>();
            foreach (var p in routePoints)
            {
                var rp = ConvertToAtcRoutePoint(p);
                if (rp != null)
                    atcRoutePoints.Add(rp);
            }
            return atcRoutePoints;
        }

        /// <summary>
        /// Builds the same AtcRoutePoint as ConvertATCRoutePoint(RoutePoint), field for field, and
        /// likewise returns null for a null point, which the caller above filters out.
        /// </summary>
        private static IATCRoutePoint ConvertToAtcRoutePoint(RoutePoint routePoint)
        {
            if (routePoint == null)
                return null;
            return new AtcRoutePoint()
            {
                Identifier = routePoint.Identifier,
                CruiseTable = routePoint.CruiseTable,
                FIR = routePoint.FIR,
                Lat = routePoint.Latitude,
                Lon = routePoint.Longitude,
                MagneticVariation = routePoint.MagneticVariation,
                Name = routePoint.Name,
                Type = GetNavPointType(routePoint.Type),
                ATCSource = routePoint.ATCSource,
                Connection = routePoint.Connection,
                Distance_previous = routePoint.DistanceFromPreviousPoint,
                Distance_accumulated = routePoint.AccumulatedDistance,
                FL = routePoint.FL,
                Speed = routePoint.Speed,
                Source = GetNavPointSource(routePoint.Source)
            };
        }

        /// <summary>
        /// Builds a resolver point from a domain point. The domain FL string is written to
        /// Altitude, and Type is worked out from both the Type value and the runtime class via
        /// GetNavPointType(IATCRoutePoint).
        /// </summary>
        public static RoutePoint ConvertATCRoutePoint(IATCRoutePoint atcRoutePoint)
        {
            if(atcRoutePoint == null)
                return null;
            // The area code and border flag start as an empty string and false, and only an
            // EWaypoint below overwrites them.
            var navPoint = new RoutePoint()
            {
                Identifier = atcRoutePoint.Identifier,
                CruiseTable = atcRoutePoint.CruiseTable,
                FIR = atcRoutePoint.FIR,
                Latitude = atcRoutePoint.Lat,
                Longitude = atcRoutePoint.Lon,
                MagneticVariation = atcRoutePoint.MagneticVariation,
                Name = atcRoutePoint.Name,
                Type = GetNavPointType(atcRoutePoint),
                ATCSource = atcRoutePoint.ATCSource,
                Connection = atcRoutePoint.Connection,
                DistanceFromPreviousPoint = atcRoutePoint.Distance_previous,
                AccumulatedDistance = atcRoutePoint.Distance_accumulated,
                Altitude = atcRoutePoint.FL,
                Speed = atcRoutePoint.Speed,
                Source = GetNavPointSource(atcRoutePoint.Source),
                IcaoAreaCode = "",
                IsBorderCrossing = false
            };
            if (atcRoutePoint is EWaypoint waypoint)
            {
                navPoint.IcaoAreaCode = waypoint.ICAO;
                // The second character of WaypointType, compared upper-cased, marks a border
                // crossing. "RU" or "ru" sets the flag, while "R" is too short and "UR" has R
                // second, so both leave it false.
                if (!string.IsNullOrEmpty(waypoint.WaypointType) && waypoint.WaypointType.Length > 1 && waypoint.WaypointType.Substring(1, 1).ToUpper() == "U")
                {
                    navPoint.IsBorderCrossing = true;
                }
            }
            return navPoint;
        }

        /// <summary>
        /// Merges several airways into one by concatenating their DirectedRoutePortions in list
        /// order. An empty list gives an airway with no portions.
        /// </summary>
        public static Contract.NavLookup.Airway ConvertToAirway(IEnumerable<Contract.NavLookup.Airway> airwayList)
        {
            if (airwayList == null)
                return null;
            var routes = new List<Contract.NavLookup.DirectedRoutePortion>();
            foreach (var airway in airwayList)
                routes.AddRange(airway.DirectedRoutePortions);
            return new Contract.NavLookup.Airway(routes);
        }

        /// <summary>
        /// Flattens the ConnectedPoints of each portion, in portion order, into one domain point
        /// list, and ConvertToAtcRoutePoints drops any null points.
        /// </summary>
        public static IAirway ConvertToIAirway(Contract.NavLookup.Airway airway)
        {
            if (airway == null)
                return null;
            var points = new List<IATCRoutePoint>();
            foreach (var drp in airway.DirectedRoutePortions)
            {
                points.AddRange(ConvertToAtcRoutePoints(drp.ConnectedPoints));
            }
            return new Airway(points);
        }

        /// <summary>
        /// Converts each airway in order, so the result has the same count as the input and a null
        /// entry becomes a null IAirway.
        /// </summary>
        public static List<IAirway> ConvertAirways(List<Contract.NavLookup.Airway> airwayList)
        {
            if (airwayList == null)
                return null;
            var airways = new List<IAirway>();
            foreach (var airway in airwayList)
            {
                airways.Add(ConvertToIAirway(airway));
            }
            return airways;
        }

        public static IPath ConvertSid(Contract.NavLookup.IPath sid)
        {
            if (sid == null)
                return null;

            // Each RoutePoint is converted one to one, so null points stay as null entries. Points
            // is assigned in the initializer after the Path constructor has run, so the setter
            // finds the resolver list already created and refills it with points converted back.
            var points = sid.Points.Select(p => ConvertATCRoutePoint(p)).ToList();
            return new Path
            {
                Points = points
            };
        }

        /// <summary>
        /// Same conversion as ConvertSid, and Length on the returned Path stays 0 because neither
        /// method sets it.
        /// </summary>
        public static IPath ConvertStar(Contract.NavLookup.IPath star)
        {
            if (star == null)
                return null;

            var points = star.Points.Select(p => ConvertATCRoutePoint(p)).ToList();
            return new Path
            {
                Points = points
            };
        }
    }
}
