/*
 * Extension methods that build flight route objects from stored route records, draw a resolved
 * route as a SQL Server geography line, and widen a resolved ATC route with the points of its SID,
 * STAR and approach procedures. Stored routes go through a new flight route controller for each
 * call, which parses the route text; flight level, distance, naming and filing options are then
 * copied onto the result. GetCompleteRoutePath merges the SID, then the STAR, then the approach
 * into the resolved point list, then recomputes course and distances and fills in missing flight
 * levels. A route point and a procedure point match only when their identifiers are equal and they
 * lie less than 0.1 apart. The merge steps reuse and change the existing ResolvedATCRoutePoint
 * objects (stay info, flight level, connection fields, course and distances) rather than working
 * on copies.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute.FlightRouteController;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Pressure;
using ASInterfaces.UserInterfaces;
using Microsoft.SqlServer.Types;
using SelnoTix.Legacy.Navigation;
using System.Globalization;
using System.Data.SqlTypes;
using System.Linq;
using SelnoTix.StoredRoutesFoundation;
using SelnoTix.NavigationDatabase.Route;

namespace SelnoTix.Domain.ASRoute.ExtentionMethods
{
    
 
    /// <summary>
    /// Stateless: every method works only on its arguments, so the class holds no shared fields.
    /// </summary>
    public static class RouteExtentionMethods
    {
        /// <summary>
        /// Builds a plain EFlightRoute; when storedRoute is null the caller gets the route the
        /// controller makes from the flight rules alone, with no route text.
        /// </summary>
        public static EFlightRoute ToFlightRoute(this clsStoredRoute storedRoute, IUser user, DateTime departureTime, IAirport departureAirport,
            IAirport destinationAirport, IEFlightRules flightRules, IESIDSTARCalculationSpecification sidStarCalculationSpecification, Dictionary<string, List<string>> noUseSids, Dictionary<string, List<string>> noUseStars)
        {
            // A new factory and controller are made on each call, so no-use lists and context from
            // one conversion never carry into the next.
            FlightRouteControllerFactory factory = new FlightRouteControllerFactory();
            IFlightRouteController flightRouteController = factory.CreateFlightRouteController(user, departureTime, departureAirport,
                destinationAirport);
            // The caller's SID exclusion map is wrapped in an outer map under the departure
            // airport's identifier, which is the shape SetNoUseSids takes; STARs are keyed by the
            // destination identifier in the same way.
            flightRouteController.SetNoUseSids(new Dictionary<string, Dictionary<string, List<string>>>(){ {departureAirport.Identifier, noUseSids} });
            flightRouteController.SetNoUseStars(new Dictionary<string, Dictionary<string, List<string>>>(){ {destinationAirport.Identifier, noUseStars} });


            var flightRoute = flightRouteController.CreateFlightRoute(flightRules);
            if (storedRoute != null)
            {
                // A stored route names its procedures, so the calculation is told to use those
                // named SID and STAR rather than choose others.
                var forceUseNamedSid = true;
                var forceUseNamedStar = true;

                if (sidStarCalculationSpecification != null)
                {
                    // The flags are written onto the specification object that was passed in, not
                    // onto a copy, so the caller's object keeps them.
                    sidStarCalculationSpecification.ForceUseNamedSid = forceUseNamedSid;
                    sidStarCalculationSpecification.ForceUseNamedStar = forceUseNamedStar;
                }

                flightRoute = flightRouteController.CreateFlightRoute(flightRules, storedRoute.Route, sidStarCalculationSpecification);

                // The stored distance is taken to be in nautical miles.
                flightRoute.RouteDistance = ASLength.Create(new NauticalMile(), storedRoute.Distance);
                flightRoute.LastUsedDate = storedRoute.LastUsedDate ;

                int tmp;

                // Strips an "FL" prefix and then an "F" prefix before parsing, so "FL350", "F350"
                // and "350" all give 350; if the rest is not an integer, FlightLevel keeps
                // whatever the controller set.
                var fl = storedRoute.FL;
                if (fl.StartsWith("FL"))
                {
                    fl = fl.Remove(0, 2);
                }
                if (fl.StartsWith("F"))
                {
                    fl = fl.Remove(0, 1);
                }
                if (Int32.TryParse(fl, out tmp))
                {
                    flightRoute.FlightLevel = tmp;
                }


                flightRoute.RouteName = storedRoute.Name;
            }

            return flightRoute;
        }

        /// <summary>
        /// Each element is built by ToCompanyFlightRoute, not ToFlightRoute, so the list holds
        /// company routes typed as EFlightRoute and every stored procedure identifier is added to
        /// the route text. The result is a list filled in full before it returns.
        /// </summary>
        public static IEnumerable<EFlightRoute> ToFlightRouteList(this IEnumerable<clsStoredRoute> routes, IUser user, DateTime departureTime,
            IAirport departureAirport, IAirport destinationAirport, IEFlightRules flightRules, IESIDSTARCalculationSpecification sidStarCalculationSpecification, Dictionary<string, List<string>> noUseSids, Dictionary<string, List<string>> noUseStars)
        {
            var flightRouteList = new List<EFlightRoute>();
            foreach (var r in routes)
            {
                flightRouteList.Add(ToCompanyFlightRoute(r, user, departureTime, departureAirport, destinationAirport, flightRules, sidStarCalculationSpecification, noUseSids, noUseStars));
            }

            return flightRouteList;
        }

        /// <summary>
        /// Converts each stored route in order, giving a list filled in full; any null element
        /// gives the controller's default company route.
        /// </summary>
        public static IEnumerable<ECompanyFlightRoute> ToCompanyFlightRouteList(this IEnumerable<clsStoredRoute> routes, IUser user, DateTime departureTime,
            IAirport departureAirport, IAirport destinationAirport, IEFlightRules flightRules, IESIDSTARCalculationSpecification sidStarCalculationSpecification, Dictionary<string, List<string>> noUseSids, Dictionary<string, List<string>> noUseStars)
        {
            var flightRouteList = new List<ECompanyFlightRoute>();
            foreach (var r in routes)
            {
                flightRouteList.Add(ToCompanyFlightRoute(r, user, departureTime, departureAirport, destinationAirport, flightRules, sidStarCalculationSpecification, noUseSids, noUseStars));
            }

            return flightRouteList;
        }

        /// <summary>
        /// Same flow as ToFlightRoute, but builds a company route and copies more stored fields.
        /// The stored SID and STAR identifiers are added to the route text instead of forcing named
        /// procedures.
        /// </summary>
        public static ECompanyFlightRoute ToCompanyFlightRoute(this clsStoredRoute storedRoute, IUser user, DateTime departureTime, IAirport departureAirport, IAirport destinationAirport, IEFlightRules flightRules, IESIDSTARCalculationSpecification sidStarCalculationSpecification, Dictionary<string, List<string>> noUseSids, Dictionary<string, List<string>> noUseStars)
        {
            FlightRouteControllerFactory factory = new FlightRouteControllerFactory();
            IFlightRouteController flightRouteController = factory.CreateFlightRouteController(user, departureTime, departureAirport,
                destinationAirport);
            flightRouteController.SetNoUseSids(new Dictionary<string, Dictionary<string, List<string>>>(){ {departureAirport.Identifier, noUseSids} });
            flightRouteController.SetNoUseStars(new Dictionary<string, Dictionary<string, List<string>>>(){ {destinationAirport.Identifier, noUseStars} });

            var flightRoute = flightRouteController.CreateCompanyFlightRoute(flightRules);
            if (storedRoute != null)
            {
                // Passed to the controller so that the procedures added to the route text are not
                // included in the filed route.
                var includeSpecifiedProceduresInFiling = false;

                // Example: SIDIdent "ABC1A", Route "P1 P2" and STARIdent "DEF2B" give "ABC1A P1 P2
                // DEF2B"; an empty or null identifier adds nothing at that end.
                var routeString = storedRoute.Route;
                if (!String.IsNullOrEmpty(storedRoute.SIDIdent))
                {
                    routeString = string.Format("{0} {1}", storedRoute.SIDIdent, routeString);
                }
                if (!String.IsNullOrEmpty(storedRoute.STARIdent))
                {
                    routeString = string.Format("{0} {1}", routeString, storedRoute.STARIdent);
                }


                flightRoute = flightRouteController.CreateCompanyFlightRoute(flightRules, routeString, includeSpecifiedProceduresInFiling, sidStarCalculationSpecification);

                // Distance and last-used date are copied after the route is parsed, so they
                // replace anything the controller computed.
                flightRoute.RouteDistance = ASLength.Create(new NauticalMile(), storedRoute.Distance);
                flightRoute.LastUsedDate = storedRoute.LastUsedDate;

                int tmp;



                // Same prefix stripping as in ToFlightRoute: "FL350" gives 350, and text that
                // won't parse leaves the controller's level in place.
                var fl = storedRoute.FL;
                if (fl.StartsWith("FL"))
                {
                    fl = fl.Remove(0, 2);
                }
                if (fl.StartsWith("F"))
                {
                    fl = fl.Remove(0, 1);
                }
                if (Int32.TryParse(fl, out tmp))
                {
                    flightRoute.FlightLevel = tmp;
                }

                // MaxFL and MinFL are parsed as they are, with no prefix stripping, so a value
                // such as "FL390" fails and the controller's maximum or minimum stays.
                if (Int32.TryParse(storedRoute.MaxFL, out tmp))
                {
                    flightRoute.MaximumFlightLevel = tmp;
                }

                if (Int32.TryParse(storedRoute.MinFL, out tmp))
                {
                    flightRoute.MinimumFlightLevel = tmp;
                }

                 // Name, type and variant become empty strings when null; Remarks is copied as it
                 // is, nulls included.
                 flightRoute.RouteName = storedRoute.Name ?? "";
                flightRoute.RouteType = storedRoute.RouteType ?? "";
                flightRoute.RouteVariant = storedRoute.RouteVariant ?? "";
                flightRoute.RouteRemarks = storedRoute.Remarks;

                // Called only after name, type and variant are assigned, so it sees the stored
                // values rather than the controller's.
                flightRoute.SetFMSId();

                // A null stored flag counts as false; when it is true, an information message is
                // added to the route's messages.
                flightRoute.UseSpecifiedATCRoutingForFiling = storedRoute.UseSpecifiedATCRoutingForFiling.GetValueOrDefault();
                if (flightRoute.UseSpecifiedATCRoutingForFiling)
                {
                    flightRoute.RouteMessageAdd("Option <Use specified ATC ROUTING for Filing> ticked ON", RouteMessageType.INFORMATION,
                             "UseSpecifiedATCRoutingForFiling");
                }
            }

            return flightRoute;
        }

        /// <summary>
        /// Returns null for a missing or unresolved route or an empty resolved point list;
        /// otherwise delegates to the point-list overload.
        /// </summary>
        public static SqlGeography GetSpatialPath(this EFlightRoute flightRoute)
        {
            if (flightRoute == null || flightRoute.ResolvedAtcRoute == null || !flightRoute.ResolvedAtcRoute.Route.Any())
            {
                return null;
            }

            return GetSpatialPath(flightRoute.ResolvedAtcRoute.Route);
        }

        /// <summary>
        /// Same null and empty guard for a resolved route object, then builds the line from its
        /// point list.
        /// </summary>
        public static SqlGeography GetSpatialPath(this ResolvedATCRoute resolvedAtcRoute)
        {
            if (resolvedAtcRoute == null || resolvedAtcRoute.Route == null || !resolvedAtcRoute.Route.Any())
            {
                return null;
            }

            return GetSpatialPath(resolvedAtcRoute.Route);
        }

        /// <summary>
        /// Builds a Well-Known Text LINESTRING from the points in route order and parses it as
        /// geography; null or empty input gives null.
        /// </summary>
        public static SqlGeography GetSpatialPath(this IEnumerable<ResolvedATCRoutePoint> resolvedAtcRoutePath)
        {
            if (resolvedAtcRoutePath == null || !resolvedAtcRoutePath.Any())
            {
                return null;
            }

            // Example: points at (lat 10, lon 20) and (lat 11, lon 21) produce "20 10, 21 11";
            // commas separate vertices, so only the first point is added without one.
            string spatialString = string.Empty;
            foreach (var pt in resolvedAtcRoutePath)
            {
                if (string.IsNullOrEmpty(spatialString))
                {
                    spatialString = pt.GetSpatialString();
                }
                else
                {
                    spatialString += ", " + pt.GetSpatialString();
                }
            }

            // SRID 4326 is WGS 84, the reference system in which the latitude and longitude values
            // are read.
            var path = SqlGeography.STLineFromText(new SqlChars("LINESTRING( " + spatialString + " ) "), 4326);


            // A route that crosses itself is not a valid geography, so it is repaired before
            // returning rather than handed to the caller invalid.
            if (path.STIsValid() == false)
            {
                path = path.MakeValid(); // Make self-intersected geography valid
            }

            return path;
        }

        /// <summary>
        /// WKT geography coordinates are written longitude first. The invariant culture keeps "."
        /// as the decimal separator, since a culture that writes "," would clash with the comma
        /// between vertices.
        /// </summary>
        public static string GetSpatialString(this ResolvedATCRoutePoint point)
        {
            return point.Lon.ToString(CultureInfo.InvariantCulture) + " " + point.Lat.ToString(CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Returns the resolved route's points with its procedures merged in; a null or unresolved
        /// route gives an empty list. Course, distance and flight level fields are updated in place
        /// on the point objects, which are shared with route.ResolvedAtcRoute.Route.
        /// </summary>
        public static IEnumerable<ResolvedATCRoutePoint> GetCompleteRoutePath(this EFlightRoute route)
        {
            if (route == null || !route.HasBeenResolved)
            {
                return new List<ResolvedATCRoutePoint>();
            }

            IEnumerable<ResolvedATCRoutePoint> path = route.ResolvedAtcRoute.Route;

            // With no procedures, the resolved list itself is returned after its points are
            // updated, not a new list.
            if (route.SID == null && route.STAR == null && route.Approach == null)
            {
                RecalculateCourseAndDistances(path);
                UpdateFlightlevels(path);

                return path;
            }

            // The order matters: the SID works from the route start, the STAR from the latest
            // common point near the end, and the approach is placed before the final point of the
            // STAR-merged path.
            path = MergePathWithSid(path, route.SID);
            path = MergePathWithStar(path, route.STAR);
            path = MergePathWithApproach(path, route.Approach);

            RecalculateCourseAndDistances(path);
            UpdateFlightlevels(path);

            return path;
        }

        /// <summary>
        /// Walks the path once, giving each point after the first its course and distance from the
        /// point before it. The running total starts from whatever the first point already holds:
        /// with legs of 10 and 15 and a first total of 0, the totals become 10 and 25.
        /// </summary>
        static void RecalculateCourseAndDistances(IEnumerable<ResolvedATCRoutePoint> path)
        {
            if (path == null)
            {
                return;
            }

            ResolvedATCRoutePoint prior = null;
            foreach (var point in path)
            {
                if (prior != null)
                {
                    point.CourseFromPrevious = CalculateCourse(prior, point);
                    point.Distance_previous = CalculateDistance(prior, point);
                    point.Distance_accumulated = prior.Distance_accumulated + point.Distance_previous;
                }

                prior = point;
            }
        }

        /// <summary>
        /// Positive infinity stands for "no course" when either point is missing; otherwise the
        /// course comes from the legacy position type.
        /// </summary>
        static double CalculateCourse(ResolvedATCRoutePoint fromPoint, ResolvedATCRoutePoint toPoint)
        {
            if (fromPoint == null || toPoint == null)
            {
                return double.PositiveInfinity;
            }

            var fromPos = new clsPosition(fromPoint.Lat, fromPoint.Lon);
            var toPos = new clsPosition(toPoint.Lat, toPoint.Lon);

            return fromPos.CourseTo(toPos);
        }

        /// <summary>
        /// Great-circle distance between two route points, with positive infinity when either is
        /// missing.
        /// </summary>
        static double CalculateDistance(ResolvedATCRoutePoint fromPoint, ResolvedATCRoutePoint toPoint)
        {
            if (fromPoint == null || toPoint == null)
            {
                return double.PositiveInfinity;
            }

            var p1 = new ASSphereCoord2D(fromPoint.Lat, fromPoint.Lon);
            var p2 = new ASSphereCoord2D(toPoint.Lat, toPoint.Lon);

            return p1.CalcDistanceTo(p2, false);
        }

        /// <summary>
        /// Overload for a procedure point, read through its Position; AreEqual uses it to test
        /// closeness.
        /// </summary>
        static double CalculateDistance(ResolvedATCRoutePoint fromPoint, ESIDSTARPoint toPoint)
        {
            if (fromPoint == null || toPoint == null)
            {
                return double.PositiveInfinity;
            }

            var p1 = new ASSphereCoord2D(fromPoint.Lat, fromPoint.Lon);
            var p2 = new ASSphereCoord2D(toPoint.Position.Latitude, toPoint.Position.Longitude);

            return p1.CalcDistanceTo(p2, false);
        }

        /// <summary>
        /// Fills each point whose FL is empty, unparseable or zero with the first positive level
        /// found at or after that point. Example: "", "FL0", "FL350", "" become FL350, FL350,
        /// FL350, FL0, since nothing positive follows the last point.
        /// </summary>
        static void UpdateFlightlevels(IEnumerable<ResolvedATCRoutePoint> path)
        {
            if (path == null)
            {
                return;
            }

            var index = 0;
            foreach (var point in path)
            {
                // The search starts at the current index, but that point's own level is zero, so
                // in practice the level comes from a later point.
                if (string.IsNullOrEmpty(point.FL) || ConvertToFlightlevel(point.FL).IsZero())
                {
                    ASFeetFlightLevel fl = GetFirstFlightlevel(path, index);
                    point.FL = $"FL{fl.Level}";
                }
                index++;
            }
        }

        /// <summary>
        /// Returns the first positive level from startIndex onward, or a level of 0 when none
        /// exists or the path is null; zero and negative levels are passed over.
        /// </summary>
        static ASFeetFlightLevel GetFirstFlightlevel(IEnumerable<ResolvedATCRoutePoint> path, int startIndex = 0)
        {
            var firstFl = new ASFeetFlightLevel(0);

            if (path == null)
            {
                return firstFl;
            }

            var index = 0;
            foreach (var point in path)
            {
                if (index >= startIndex)
                {
                    ASFeetFlightLevel fl = ConvertToFlightlevel(point.FL);
                    if (fl != null && fl.Level > 0)
                    {
                        return fl;
                    }
                }

                index++;
            }

            return firstFl;
        }

        /// <summary>
        /// Parses "FL350", "F350", "FL 350" or "350" into a feet flight level; null, empty or
        /// unparseable text gives level 0.
        /// </summary>
        static ASFeetFlightLevel ConvertToFlightlevel(string flightlevelString)
        {
            var fl = new ASFeetFlightLevel(0);

            if (string.IsNullOrEmpty(flightlevelString))
            {
                return fl;
            }

            // The length checks keep a bare "FL" or "F" from being cut to nothing; "FL" then loses
            // only its "F", leaving "L", which fails to parse and gives 0.
            if (flightlevelString.StartsWith("FL") && flightlevelString.Length > 2)
            {
                flightlevelString = flightlevelString.Substring(2).Trim();
            }

            if (flightlevelString.StartsWith("F") && flightlevelString.Length > 1)
            {
                flightlevelString = flightlevelString.Substring(1).Trim();
            }

            var flLevel = 0;
            if (!int.TryParse(flightlevelString, out flLevel))
            {
                return fl;
            }

            fl = new ASFeetFlightLevel(flLevel);

            return fl;
        }

        /// <summary>
        /// Keeps the route's first point, then the SID points, then the route from the chosen
        /// joining point onward. Without a usable SID, or if its last point is null, the path comes
        /// back unchanged.
        /// </summary>
        static IEnumerable<ResolvedATCRoutePoint> MergePathWithSid(IEnumerable<ResolvedATCRoutePoint> path, ISidStarWrapper sid)
        {
            if (path == null)
            {
                return path;
            }

            if (sid == null || sid.Path == null || sid.Path.Points == null || !sid.Path.Points.Any())
            {
                return path;
            }
            if (sid.Path.Points.LastOrDefault() == null)
            {
                return path;
            }

            IEnumerable<ResolvedATCRoutePoint> routeEnd = GetEndOfRoute(path, sid);
            return MergeSidWithRouteParts(path.Take(1), sid, routeEnd);
        }

        /// <summary>
        /// Builds the SID-plus-remainder list first, then puts the route-start points in front of
        /// it.
        /// </summary>
        private static IEnumerable<ResolvedATCRoutePoint> MergeSidWithRouteParts(
            IEnumerable<ResolvedATCRoutePoint> routeStart, ISidStarWrapper sid,
            IEnumerable<ResolvedATCRoutePoint> routeEnd)
        {
            var newPath = new List<ResolvedATCRoutePoint>();
            if (routeStart == null && routeEnd == null)
            {
                return newPath;
            }

            if (sid != null)
            {
                newPath = AddSidPathToRoute(sid, routeEnd);
            }

            if (routeStart != null && routeStart.Any())
            {
                newPath.InsertRange(0, routeStart);
            }

            return newPath;
        }

        /// <summary>
        /// Keeps the route up to the latest point it shares with the STAR, adds STAR points from
        /// there on, then adds back the route's final point. The route points between the join and
        /// the final point are dropped.
        /// </summary>
        static IEnumerable<ResolvedATCRoutePoint> MergePathWithStar(IEnumerable<ResolvedATCRoutePoint> path, ISidStarWrapper star)
        {
            if (path == null)
            {
                return path;
            }

            if (star == null || star.Path == null || star.Path.Points == null || !star.Path.Points.Any())
            {
                return path;
            }

            if (star.Path.Points.FirstOrDefault() == null)
            {
                return path;
            }

            IEnumerable<ResolvedATCRoutePoint> routeStart = GetStartOfRoute(path, star);
            // Example: route DEP A B C ARR and STAR B D E. The start is DEP A B, the STAR part is
            // B D E with the route's B taken out, and ARR is added, giving DEP A B D E ARR; C is
            // dropped.
            return MergeStarWithRouteParts(routeStart, star, path.Skip(path.Count() - 1));
        }

        /// <summary>
        /// Also used for approaches. A final point whose identifier equals the last merged point is
        /// added without its duplicate.
        /// </summary>
        private static IEnumerable<ResolvedATCRoutePoint> MergeStarWithRouteParts(
            IEnumerable<ResolvedATCRoutePoint> routeStart, ISidStarWrapper star,
            IEnumerable<ResolvedATCRoutePoint> routeEnd)
        {
            var newPath = new List<ResolvedATCRoutePoint>();
            if (routeStart == null && routeEnd == null)
            {
                return newPath;
            }

            if (routeStart != null)
            {
                newPath.AddRange(routeStart);
            }

            if (star != null)
            {
                newPath = AddStarPathToRoute(newPath, star);
            }

            if (routeEnd != null)
            {
                if (routeEnd.Any() && newPath.Any() && (routeEnd.First().Identifier == newPath.Last().Identifier))
                {
                    newPath.AddRange(routeEnd.Skip(1));
                }
                else
                {
                    newPath.AddRange(routeEnd);
                }
            }

            return newPath;
        }

        /// <summary>
        /// Puts the approach between the second-to-last route point and the last one. When the
        /// approach starts at the second-to-last point, the STAR merge is reused so that point is
        /// not listed twice.
        /// </summary>
        static IEnumerable<ResolvedATCRoutePoint> MergePathWithApproach(IEnumerable<ResolvedATCRoutePoint> path, ISidStarWrapper approach)
        {
            if (path == null)
            {
                return path;
            }

            if (approach == null || approach.Path == null || approach.Path.Points == null || !approach.Path.Points.Any())
            {
                return path;
            }

            var approachFirstPoint = approach.Path.Points.FirstOrDefault();
            if (approachFirstPoint == null)
            {
                return path;
            }

            var prelimPath = path.Take(path.Count() - 1);
            // Example: route ... E ARR with approach E F G takes this branch and gives ... E F G
            // ARR, where E holds the route's level and connection.
            if (AreEqual(prelimPath.Last(), approachFirstPoint))
            {
                return MergeStarWithRouteParts(prelimPath, approach, path.Skip(path.Count() - 1));
            }

            // With no shared first point, every approach point is inserted in full, with no
            // trimming or de-duplication.
            var mergedPath = new List<ResolvedATCRoutePoint>(prelimPath);
            IEnumerable<ResolvedATCRoutePoint> approachPath = ConvertToAtcRoutePointList(approach.Path.Points, approach.Arinc424Identifier, ProcedureConnectionType.Approach);
            mergedPath.AddRange(approachPath);
            mergedPath.AddRange(path.Skip(path.Count() - 1));

            return mergedPath;
        }

        /// <summary>
        /// Returns the route points up to and including the last common STAR point; with none, the
        /// path itself is returned.
        /// </summary>
        static IEnumerable<ResolvedATCRoutePoint> GetStartOfRoute(IEnumerable<ResolvedATCRoutePoint> path, ISidStarWrapper star)
        {
            ESIDSTARPoint lastCommonPoint = GetLastCommonStarPoint(path, star);
            if (lastCommonPoint == null)
            {
                return path;
            }

            var startOfRoute = new List<ResolvedATCRoutePoint>();
            foreach (ResolvedATCRoutePoint point in path)
            {
                startOfRoute.Add(point);
                if (AreEqual(point, lastCommonPoint))
                {
                    break;
                }
            }

            return startOfRoute;
        }

        /// <summary>
        /// Returns the route from the chosen joining SID point onward. For a missed approach, or
        /// when no point is shared, it drops only the route's first point. SkipWhile is deferred,
        /// so the list is walked when it is read later.
        /// </summary>
        static IEnumerable<ResolvedATCRoutePoint> GetEndOfRoute(IEnumerable<ResolvedATCRoutePoint> path, ISidStarWrapper sid)
        {
            if (sid is global::SelnoTix.NavigationDatabase.Route.IMissedApproachWrapper)
            {
                return path.Skip(1);
            }

            ESIDSTARPoint lastCommonPoint = GetFirstCommonSidPoint(path, sid);
            if (lastCommonPoint == null)
            {
                return path.Skip(1);
            }

            return path.SkipWhile(p => !AreEqual(p, lastCommonPoint));
        }

        /// <summary>
        /// Walks the route backwards and returns the STAR point that matches the latest matching
        /// route point; the STAR point is returned, not the route point.
        /// </summary>
        static ESIDSTARPoint GetLastCommonStarPoint(IEnumerable<ResolvedATCRoutePoint> path, ISidStarWrapper star)
        {
            if (star == null || star.Path == null || star.Path.Points == null || !star.Path.Points.Any())
            {
                return null;
            }

            if (path == null || !path.Any())
            {
                return null;
            }

            ESIDSTARPoint lastCommonPoint = null;
            var reversedRoutePath = new List<ResolvedATCRoutePoint>(path);
            reversedRoutePath.Reverse();

            foreach (ResolvedATCRoutePoint routePoint in reversedRoutePath)
            {
                foreach (ESIDSTARPoint starPoint in star.Path.Points)
                {
                    if (AreEqual(routePoint, starPoint))
                    {
                        lastCommonPoint = starPoint;
                        return lastCommonPoint;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Walks the SID backwards and returns the latest SID point that matches any route point,
        /// wherever that point lies in the route.
        /// </summary>
        static ESIDSTARPoint GetFirstCommonSidPoint(IEnumerable<ResolvedATCRoutePoint> path, ISidStarWrapper sid)
        {
            if (sid == null || sid.Path == null || sid.Path.Points == null || !sid.Path.Points.Any())
            {
                return null;
            }

            if (path == null || !path.Any())
            {
                return null;
            }

            ESIDSTARPoint lastCommonPoint = null;

            var reversedPath = new List<ESIDSTARPoint>(sid.Path.Points);
            reversedPath.Reverse();

            foreach (ESIDSTARPoint starPoint in reversedPath)
            {
                foreach (ResolvedATCRoutePoint routePoint in path)
                {
                    if (AreEqual(routePoint, starPoint))
                    {
                        lastCommonPoint = starPoint;
                        return lastCommonPoint;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Puts the SID points in front of the route path. Points past the joining point are cut
        /// off, and the joining point replaces the route's own first point when their identifiers
        /// are equal.
        /// </summary>
        static List<ResolvedATCRoutePoint> AddSidPathToRoute(ISidStarWrapper sid, IEnumerable<ResolvedATCRoutePoint> path)
        {
            var updatedPath = new List<ResolvedATCRoutePoint>();
            if (path == null)
            {
                return updatedPath;
            }

            updatedPath.AddRange(path);

            if (sid == null || sid.Path == null || sid.Path.Points == null || !sid.Path.Points.Any())
            {
                return updatedPath;
            }

            // A missed approach is put in front of the path whole, without the trimming by
            // connection below.
            var sidPoints = new List<ESIDSTARPoint>(sid.Path.Points);
            if (sid is global::SelnoTix.NavigationDatabase.Route.IMissedApproachWrapper)
            {
                // Removes the last point of the Missed approach, as this is the same point that the route path starts at
                if (sidPoints.Last().Identifier == updatedPath.First().Identifier)
                {
                    sidPoints = sidPoints.Take(sidPoints.Count - 1).ToList();
                }
                updatedPath.InsertRange(0, ConvertToAtcRoutePointList(sidPoints, sid.Arinc424Identifier, ProcedureConnectionType.MissedApproach));
                return updatedPath;
            }

            // Reversing the sid path points because it should be processed the other way
            sidPoints.Reverse();

            // Example: SID S1 A S3 with route A B gives reversed S3 A S1, skips S3, and restores
            // the order as S1 A. A then takes the route's stay info and replaces the route's A,
            // giving S1 A B.
            var routeFirstPoint = updatedPath.First();
            // Checks if the route and the procedure are "connected".
            bool isSidAndAtcRouteConnected = IsProcedureAndAtcRouteConnected(sid, path);

            // Removes the path points that are not of interest. All points after (and including) the route's first point should not be added.
            var updatedSidPoints = sidPoints
                .SkipWhile(sidPoint => isSidAndAtcRouteConnected && !AreEqual(routeFirstPoint, sidPoint)
                )
                .ToList();

            // Reverses the sid path back to its proper order and converts it to ResolvedATCRoutePoints
            updatedSidPoints.Reverse();
            // If the SID is not connected, the skip does nothing and every SID point is kept.
            IEnumerable<ResolvedATCRoutePoint> sidAtcRoutePoints = ConvertToAtcRoutePointList(updatedSidPoints, sid.Arinc424Identifier, ProcedureConnectionType.SID);

            // Checks if the last point of the converted sid path is equal to the first point in the route path,
            // and if so it carries the stay info of the route's first point over to the sid point and removes the route's first point.
            if (sidAtcRoutePoints.Any() && updatedPath.Any() && updatedPath.First().Identifier == sidAtcRoutePoints.Last().Identifier)
            {
                sidAtcRoutePoints.Last().StayInfo = updatedPath.First().StayInfo;
                updatedPath.RemoveAt(0);
            }

            updatedPath.InsertRange(0, sidAtcRoutePoints);

            return updatedPath;
        }

        /// <summary>
        /// True when any route point matches any SID point; the reversed walk only changes which
        /// match is found first, not the result.
        /// </summary>
        private static bool IsProcedureAndAtcRouteConnected(ISidStarWrapper sid, IEnumerable<ResolvedATCRoutePoint> path)
        {
            if ((sid?.Path?.Points == null) || !sid.Path.Any() || path == null)
            {
                return false;
            }

            foreach (var routePoint in path.Reverse())
            {
                foreach (var sidPoint in sid.Path.Points)
                {
                    if (AreEqual(routePoint, sidPoint))
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Adds STAR points starting at the first one that matches the route's last point. If none
        /// matches, nothing is added.
        /// </summary>
        static List<ResolvedATCRoutePoint> AddStarPathToRoute(IEnumerable<ResolvedATCRoutePoint> route, ISidStarWrapper star)
        {
            var updatedRoute = new List<ResolvedATCRoutePoint>();
            if (route == null)
            {
                return updatedRoute;
            }

            updatedRoute.AddRange(route);

            if (star == null || star.Path == null || star.Path.Points == null || !star.Path.Points.Any())
            {
                return updatedRoute;
            }


            // Removes the points of the star path that should not be added to the route
            var starPoints = new List<ESIDSTARPoint>();
            // Once a match sets adding, every later STAR point is kept, even ones that do not
            // match.
            var lastRoutePoint = updatedRoute.Last();
            var adding = false;
            foreach (ESIDSTARPoint point in star.Path.Points)
            {
                if (AreEqual(lastRoutePoint, point))
                {
                    adding = true;
                }

                if (adding)
                {
                    starPoints.Add(point);
                }
            }

            IEnumerable<ResolvedATCRoutePoint> routeEndPath = ConvertToAtcRoutePointList(starPoints, star.Arinc424Identifier, ProcedureConnectionType.STAR);

            if (routeEndPath.Any() && updatedRoute.Any())
            {
                var lastPointInRoute = updatedRoute.Last();
                var firstPointInStarPath = routeEndPath.First();
                // The first STAR point is joined direct by default. If it duplicates the route's
                // last point, it takes that point's level and connection instead, and the route's
                // copy is removed.
                firstPointInStarPath.ConnectionFromPrevious = "DCT";
                firstPointInStarPath.ConnectionType = ResolvedRouteConnectionType.DCT;

                if (lastPointInRoute.Identifier == firstPointInStarPath.Identifier)
                {
                    firstPointInStarPath.FL = lastPointInRoute.FL;
                    firstPointInStarPath.ConnectionFromPrevious = lastPointInRoute.ConnectionFromPrevious;
                    firstPointInStarPath.ConnectionType = lastPointInRoute.ConnectionType;

                    updatedRoute.RemoveAt(updatedRoute.Count - 1);
                }
            }

            updatedRoute.AddRange(routeEndPath);

            return updatedRoute;
        }

        /// <summary>
        /// Both the identifier and nearness must match, so two fixes with the same name far apart
        /// are not treated as the same point.
        /// </summary>
        static bool AreEqual(ResolvedATCRoutePoint atcRoutePoint, ESIDSTARPoint sidstarPoint)
        {
            if (atcRoutePoint == null || sidstarPoint == null)
            {
                return false;
            }

            return atcRoutePoint.Identifier == sidstarPoint.Identifier && CalculateDistance(atcRoutePoint, sidstarPoint) < 0.1; //milje
        }

        /// <summary>
        /// Converts procedure points in order, skipping nulls. Each point gets the procedure
        /// identifier as its connection name and the mapped connection type.
        /// </summary>
        static IEnumerable<ResolvedATCRoutePoint> ConvertToAtcRoutePointList(IEnumerable<ESIDSTARPoint> procedurePointList, string procedureIdentifier, ProcedureConnectionType procedureConnectionType)
        {
            var pointList = new List<ResolvedATCRoutePoint>();

            if (procedurePointList == null || !procedurePointList.Any())
            {
                return pointList;
            }

            foreach (ESIDSTARPoint point in procedurePointList)
            {
                var atcPoint = ConvertToAtcRoutePoint(point);

                if (atcPoint != null)
                {
                    atcPoint.ConnectionFromPrevious = procedureIdentifier;
                    atcPoint.ConnectionType = ConvertToRouteConnectionType(procedureConnectionType);
                    pointList.Add(atcPoint);
                }
            }

            return pointList;
        }

        /// <summary>
        /// The four known procedure kinds map one to one; any other value falls back to DCT.
        /// </summary>
        static ResolvedRouteConnectionType ConvertToRouteConnectionType(ProcedureConnectionType procedureConnectionType)
        {
            switch (procedureConnectionType)
            {
                case ProcedureConnectionType.SID:
                    return ResolvedRouteConnectionType.SID;
                case ProcedureConnectionType.STAR:
                    return ResolvedRouteConnectionType.STAR;
                case ProcedureConnectionType.Approach:
                    return ResolvedRouteConnectionType.Approach;
                case ProcedureConnectionType.MissedApproach:
                    return ResolvedRouteConnectionType.MissedApproach;
                default:
                    return ResolvedRouteConnectionType.DCT;
            }
        }

        /// <summary>
        /// Copies identifier, position, magnetic variation, FIR and the trimmed ICAO area code, and
        /// sets fixed lower and upper levels of 0 and 660. No FL is set here, so
        /// GetCompleteRoutePath's level fill gives these points a level if theirs is empty.
        /// </summary>
        static ResolvedATCRoutePoint ConvertToAtcRoutePoint(ESIDSTARPoint procedurePoint)
        {
            if (procedurePoint == null)
            {
                return null;
            }

            return new ResolvedATCRoutePoint
            {
                Identifier = procedurePoint.Identifier,
                Lat = procedurePoint.Position.Latitude,
                Lon = procedurePoint.Position.Longitude,
                MagneticVariation = procedurePoint.MagneticVariationString,
                FIR = procedurePoint.FIR, 
                IcaoAreaCode = procedurePoint.ICAO.Trim(),
                LowerLevel = 0,
                UpperLevel = 660,
            };
        }
    }
}
