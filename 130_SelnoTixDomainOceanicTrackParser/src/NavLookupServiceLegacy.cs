/*
 * Each Get* call forwards to the wrapped service and sends its result through one of the private
 * Map overloads. Airways split into one point list per directed portion, paths keep their length
 * and rebuilt points, and each route point is copied field by field while its type and source
 * enums are translated. Every collection Map returns is a new list, empty rather than null for
 * null or empty input, with null points dropped.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Utility.ATCRoute;
using NavLookup;

namespace SelnoTix.Domain.OceanicTrackParser
{
    

    /// <summary>
    /// Adapts NavLookupService, fixed to the date given at construction and the application's
    /// current user, to INavLookupService by
    /// converting its results into ATCRoute types. The Is* checks pass straight through.
    /// </summary>
    public class NavLookupServiceLegacy : INavLookupService
    {
        /// <summary>
        /// Created once in the constructor and used by every call, so all lookups on one instance
        /// share the same date and user.
        /// </summary>
        private NavLookupService navLookupService;

        /// <summary>
        /// Every later lookup on this instance runs against the date passed here; another date
        /// needs a new instance.
        /// </summary>
        public NavLookupServiceLegacy(DateTime dateTime)
        {
            navLookupService = new NavLookupService(dateTime, ASConfiguration.EApplication.GenericInstance.ApplicationSettings.CurrentUser);
        }

        public IATCRoutePoint GetAirport(string airport)
        {
            // The single-point Map overload handles this result, so a null airport stays null
            // instead of becoming an empty point.
            return Map(navLookupService.GetAirport(airport));
        }

        public IEnumerable<IAirway> GetAirway(string atcRouteElement)
        {
            // The wrapped call is the plural GetAirways; each airway it returns may yield several
            // IAirway entries, one per directed portion.
            return Map(navLookupService.GetAirways(atcRouteElement));
        }

        public IEnumerable<IATCRoutePoint> GetNavPoint(string atcRouteElement)
        {
            return Map(navLookupService.GetNavPoint(atcRouteElement));
        }

        public IEnumerable<IPath> GetSid(string sid, string next, string dep, string rw = "")
        {
            // Each returned path keeps its Length, and its points are rebuilt one by one through
            // Map.
            return Map(navLookupService.GetSid(sid, next, dep, rw));
        }

        public IEnumerable<IPath> GetStar(string star, string prev, string dest, string rw = "")
        {
            return Map(navLookupService.GetStar(star, prev, dest, rw));
        }

        public IEnumerable<IATCRoutePoint> GetUserDefinedWaypoint(string atcRouteElement)
        {
            return Map(navLookupService.GetUserDefinedWaypoint(atcRouteElement));

        }

        public bool IsAirway(string atcRouteElement)
        {
            return navLookupService.IsAirway(atcRouteElement);
        }

        public bool IsSID(string atcRouteElement, string dep)
        {
            return navLookupService.IsSID(atcRouteElement, dep);
        }

        public bool IsSTAR(string atcRouteElement, string dest)
        {
            return navLookupService.IsSTAR(atcRouteElement, dest);
        }

        public bool IsUserDefinedWaypoint(string atcRouteElement)
        {
            return navLookupService.IsUserDefinedWaypoint(atcRouteElement);
        }

        public bool IsWaypoint(string atcRouteElement)
        {
            return navLookupService.IsWaypoint(atcRouteElement);
        }

        /// <summary>
        /// Flattens airways: every directed route portion of every airway becomes its own Airway of
        /// mapped points, so two airways with three portions each return six entries.
        /// </summary>
        private IEnumerable<IAirway> Map(IEnumerable<global::SelnoTix.Utility.AtcRouteResolver.Contract.NavLookup.Airway> airways)
        {
            var _airways = new List<IAirway>();
            if (airways != null && airways.Any())
            {
                foreach (var airway in airways)
                {
                    foreach (var routePath in airway.DirectedRoutePortions)
                    {
                        var _points = new List<IATCRoutePoint>();
                        if (routePath.ConnectedPoints != null && routePath.ConnectedPoints.Any())
                        {
                            foreach (var point in routePath.ConnectedPoints)
                            {
                                var _newPoint = this.Map(point);
                                if (_newPoint != null)
                                {
                                    _points.Add(_newPoint);
                                }
                            }
                        }
                        // Added even when _points is empty, so the output count follows the
                        // portion count, not the point count.
                        _airways.Add(new Airway(_points));
                    }
                    
                }
            }

            return _airways;
        }

        /// <summary>
        /// Wraps each path in a Path whose Points setter copies the mapped list; because null
        /// points are dropped, a path can hold fewer points than its source.
        /// </summary>
        private IEnumerable<IPath> Map(IEnumerable<global::SelnoTix.Utility.AtcRouteResolver.Contract.NavLookup.IPath> paths)
        {
            var _paths = new List<IPath>();
            if (paths != null && paths.Any())
            {
                foreach (var path in paths)
                {
                    _paths.Add(new Path()
                    {
                        Length = path.Length,
                        Points = Map(path.Points).ToList()
                    });
                }
            }

            return _paths;
        }
        /// <summary>
        /// Maps the points in order and drops nulls; null or empty input returns an empty list.
        /// </summary>
        private IEnumerable<IATCRoutePoint> Map(IEnumerable<global::SelnoTix.Utility.AtcRouteResolver.Contract.RoutePoint> points)
        {
            
            var _points = new List<IATCRoutePoint>();
            if (points != null && points.Any())
            {
                foreach (var point in points)
                {
                    var _newPoint = this.Map(point);
                    if (_newPoint != null)
                    {
                        _points.Add(_newPoint);
                    }
                }
            }

            return _points;
        }
        /// <summary>
        /// Field-by-field copy in which AccumulatedDistance becomes Distance_accumulated,
        /// DistanceFromPreviousPoint becomes Distance_previous and Latitude/Longitude become
        /// Lat/Lon, while Source and Type go through the enum Map overloads.
        /// </summary>
        private IATCRoutePoint Map(global::SelnoTix.Utility.AtcRouteResolver.Contract.RoutePoint routePoint)
        {
            // A null input maps to null, which the list overloads then filter out.
            if (routePoint == null)
            {
                return null;
            }
            return new ATCRoutePoint()
            {
                ATCSource = routePoint.ATCSource,
                Connection = routePoint.Connection,
                CruiseTable = routePoint.CruiseTable,
                Distance_accumulated = routePoint.AccumulatedDistance,
                Distance_previous = routePoint.DistanceFromPreviousPoint,
                FIR = routePoint.FIR,
                FL = routePoint.FL,
                FlightRule = routePoint.FlightRule,
                Identifier = routePoint.Identifier,
                Lat = routePoint.Latitude,
                Lon = routePoint.Longitude,
                MagneticVariation = routePoint.MagneticVariation,
                Name = routePoint.Name,
                Source = this.Map(routePoint.Source),
                Speed = routePoint.Speed,
                StayInfo = routePoint.StayInfo,
                Type = this.Map(routePoint.Type)
            };
        }

        /// <summary>
        /// Position_START, Position_STAR and Position_SID all collapse to Waypoint, so the SID/STAR
        /// distinction is lost here; any type not listed becomes Unknown.
        /// </summary>
        private NavPointType Map(global::SelnoTix.Utility.AtcRouteResolver.Contract.PointType type)
        {
            switch (type)
            {
                case global::SelnoTix.Utility.AtcRouteResolver.Contract.PointType.Airport:
                    return NavPointType.Airport;
                case global::SelnoTix.Utility.AtcRouteResolver.Contract.PointType.FlightLevelChange:
                    return NavPointType.FlightLevelChange;
                case global::SelnoTix.Utility.AtcRouteResolver.Contract.PointType.Position:
                    return NavPointType.Position;
                case global::SelnoTix.Utility.AtcRouteResolver.Contract.PointType.Position_START:
                case global::SelnoTix.Utility.AtcRouteResolver.Contract.PointType.Position_STAR:
                case global::SelnoTix.Utility.AtcRouteResolver.Contract.PointType.Position_SID:
                    return NavPointType.Waypoint;
                case global::SelnoTix.Utility.AtcRouteResolver.Contract.PointType.SpeedChange:
                    return NavPointType.SpeedChange;
                default:
                    return NavPointType.Unknown;
            }
        }

        /// <summary>
        /// One-to-one translation of point sources, with the underscored SAR names becoming
        /// StandardSar, CustomSar and LocalSar; any value not listed maps to Unknown.
        /// </summary>
        private NavPointSource Map(global::SelnoTix.Utility.AtcRouteResolver.Contract.PointSource source)
        {
            switch (source)
            {
                case global::SelnoTix.Utility.AtcRouteResolver.Contract.PointSource.Standard_SAR:
                    return NavPointSource.StandardSar;
                case global::SelnoTix.Utility.AtcRouteResolver.Contract.PointSource.Custom_SAR:
                    return NavPointSource.CustomSar;
                case global::SelnoTix.Utility.AtcRouteResolver.Contract.PointSource.Nav:
                    return NavPointSource.Nav;
                case global::SelnoTix.Utility.AtcRouteResolver.Contract.PointSource.Nav1:
                    return NavPointSource.Nav1;
                case global::SelnoTix.Utility.AtcRouteResolver.Contract.PointSource.Nav2:
                    return NavPointSource.Nav2;
                case global::SelnoTix.Utility.AtcRouteResolver.Contract.PointSource.PseudoNamed:
                    return NavPointSource.PseudoNamed;
                case global::SelnoTix.Utility.AtcRouteResolver.Contract.PointSource.Local_SAR:
                    return NavPointSource.LocalSar;
                case global::SelnoTix.Utility.AtcRouteResolver.Contract.PointSource.Predefined:
                    return NavPointSource.Predefined;
                case global::SelnoTix.Utility.AtcRouteResolver.Contract.PointSource.UserDefined:
                    return NavPointSource.UserDefined;
                default:
                    return NavPointSource.Unknown;
            }
        }
    }
    
}
