/*
 * Gets recently filed routes for a city pair from the AMEXSY web service and reduces them to a
 * distance-sorted list of stored routes. FindRoutes fetches the list and hands it to
 * GenerateUniqueRoutes, which works on the entries in parallel. Each entry is filtered by the band
 * from GetFlightLevelLimits, normalised and, if it has no distance, validated in
 * GetUniqueRouteItem, then copied by GetRouteFromAmexsyRoute. Two concurrent dictionaries shared
 * by all iterations reject repeated ATC strings and repeated rounded distances. Exceptions are
 * logged, not rethrown.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using SelnoTix.Business.Logic.Aviation.Route;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.LogicInterfaces;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.StoredRoutesFoundation;
using SelnoTix.Utility.ASErrorHandling;
using AMEXSR = SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference.AMEXSYStoredRoute;

namespace SelnoTix.Domain.ASRoute.Mediator.Adapters
{
    public class RecentlyFiledRoutesGenerator
    {
        /// <summary>
        /// One logger shared by all instances, used for the critical error below and for
        /// invalid-route debug lines.
        /// </summary>
        private static readonly ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(RecentlyFiledRoutesGenerator));

        public List<clsStoredRoute> FindRoutes(IRouteValidator validator,
                                                string departureAirport,
                                                string destinationAirport,
                                                global::ASInterfaces.UserInterfaces.IUser user,
                                                int flightlevel,
                                                DateTime departureTime,
                                                IEAircraft aircraft)
        {
            var routes = new List<clsStoredRoute>();
            try
            {
                using (var amexsy = WebServiceFactoryFacade.GetAMEXSYService())
                {
                    // The raw service list goes straight into the parallel loop; Parallel.ForEach
                    // throws ArgumentNullException on a null source, which the catch below turns
                    // into an empty result.
                    var result = amexsy.GetAMEXSYRouteList(user, departureAirport, destinationAirport, departureTime);
                    routes = GenerateUniqueRoutes(user, validator, result, aircraft, departureTime, flightlevel);
                }
                return routes;
            }
            catch (Exception exc)
            {
                // Callers get the list as assigned so far, which is empty unless the failure comes
                // after GenerateUniqueRoutes returned, so a failure looks like "no routes".
                s_Log.CriticalError("An error occured during retrieval of recently filed routes.", exc);
                return routes;
            }
        }

        /// <summary>
        /// Keeps at most one route per rounded distance and per ATC string, then sorts the result
        /// by distance. The distance is claimed atomically with TryAdd, so parallel iterations
        /// cannot add two routes with the same distance. Which duplicate survives depends on thread timing.
        /// </summary>
        private static List<clsStoredRoute> GenerateUniqueRoutes(
                                                        global::ASInterfaces.UserInterfaces.IUser user,
                                                        IRouteValidator validator,
                                                        IEnumerable<AMEXSR> routes,
                                                        IEAircraft aircraft,
                                                        DateTime std,
                                                        int fl)
        {
            var result = new ConcurrentBag<clsStoredRoute>();

            // Computed once for all iterations, e.g. fl 250 gives 200..300 and fl 310 gives
            // 270..999.
            var flightlevelLimits = GetFlightLevelLimits(fl);
            // Keys are normalised ATC strings; values only repeat the key. The distance dictionary
            // below works the same way with rounded distances.
            var uniqueRouteList = new ConcurrentDictionary<string, string>();
            var uniqueRouteDistList = new ConcurrentDictionary<int, int>();
            // Iterations change the service objects themselves: GetUniqueRouteItem overwrites
            // route.Route and possibly route.Distance.
            Parallel.ForEach(routes, (route) =>
            {
                // The check runs against the unique form of route.Route, which is the form the
                // dictionary stores.
                if (IsRouteFlightlevelWithinLimits(Parsing.FlightlevelStringToInt(route.CruiseFL), fl, flightlevelLimits) && !uniqueRouteList.ContainsKey(Parsing.GetUniqueRoute(route.Route, route.FL)))
                {
                    UniqueRouteItem uniRoute = GetUniqueRouteItem(user, 
                                                    validator, 
                                                    route,
                                                    flightlevelLimits,
                                                    aircraft,
                                                    std,
                                                    fl);
                    // A route whose distance stayed 0 after failed validation still claims
                    // distance 0, so at most one zero-distance route survives.
                    if (uniRoute != null && uniqueRouteDistList.TryAdd(uniRoute.RouteDistance, uniRoute.RouteDistance))
                    {
                        uniqueRouteList.GetOrAdd(uniRoute.ATCRoute, uniRoute.ATCRoute);
                        result.Add(uniRoute.Route);
                    }
                }
            });
            // Sorts by the unrounded distance copied into each stored route; the rounded keys are
            // already distinct, so no two results tie.
            return result.OrderBy(r => r.Distance).ToList();
        }

        private static bool IsRouteFlightlevelWithinLimits(int cruiseFlightlevel,
                                                           int flightlevel,
                                                           FlightLevelLimit flightlevelLimits)
        {
            // With the bands from GetFlightLevelLimits, fl 250 gives 200..300: the minimum test
            // compares the planned level (250 > 200) and the maximum test the cruise level, so
            // cruise 290 passes and 300 fails.
            return flightlevel > flightlevelLimits.MinFlightLevel &&
                   cruiseFlightlevel < flightlevelLimits.MaxFlightLevel;
        }

        private static UniqueRouteItem GetUniqueRouteItem(
                                                        global::ASInterfaces.UserInterfaces.IUser user,
                                                        IRouteValidator validator,
                                                        AMEXSR route,
                                                        FlightLevelLimit flightlevelLimits,
                                                        IEAircraft aircraft,
                                                        DateTime departureTime,
                                                        int flightlevel)
        {
            // The limit test is repeated here, so this method returns null for an out-of-band
            // route even when called without the check in the loop.
            var cruiseFlightevel = Parsing.FlightlevelStringToInt(route.CruiseFL);

            if (flightlevel <= flightlevelLimits.MinFlightLevel ||
                cruiseFlightevel >= flightlevelLimits.MaxFlightLevel)
                return null;

            // Writes the normalised form back into the service object, so the copy made by
            // GetRouteFromAmexsyRoute carries it.
            route.Route = Parsing.GetUniqueRoute(route.Route, route.FL);

            // Math.Round uses round-half-to-even, so 0.4 and 0.5 both give 0 and trigger
            // validation, while 1.5 gives 2.
            if ((int)Math.Round(route.Distance, 0) == 0)
            {
                //Route distance is not known from route source, attempt to validate route. Note: results in a NAV lookup.
                var destId = route.DestId;
                var adepId = route.AdepId;
                var atcRoute = route.Route;
                var initialfl = flightlevel.ToString();
                // Validation uses the planned flight level, not the route's cruise level.
                var result = validator.ValidateRoute(departureTime, user, initialfl, adepId, destId, atcRoute, true);
                // A null IsValid counts as invalid; the distance then stays 0 and the route is
                // still returned.
                if (result.IsValid.HasValue && result.IsValid.Value)
                {
                    route.Distance = result.RouteDistance;
                }
                else
                {
                    s_Log.DebugFormat("Route: {0} is not valid.", route.Route);
                }
            }

            var uniqueRoute = GetRouteFromAmexsyRoute(route);
            return new UniqueRouteItem()
            {
                Route = uniqueRoute,
                ATCRoute = uniqueRoute.Route,
                RouteDistance = (int)Math.Round(route.Distance, 0)
            };
        }

        /// <summary>
        /// From 290 upward the band is fixed at 270..999; below it the band is ±50 around the
        /// planned level, e.g. 200 gives 150..250.
        /// </summary>
        private static FlightLevelLimit GetFlightLevelLimits(int initialFlightlevel)
        {
            if (initialFlightlevel >= 290)
            {
                return new FlightLevelLimit { MinFlightLevel = 270, MaxFlightLevel = 999 };
            }
            else
            {
                return new FlightLevelLimit
                {
                    MinFlightLevel = initialFlightlevel - 50,
                    MaxFlightLevel = initialFlightlevel + 50
                };
            }
        }

        private static clsStoredRoute GetRouteFromAmexsyRoute(AMEXSR route)
        {
            // Null input gives null output.
            if (route == null)
            {
                return null;
            }

            var result = new clsStoredRoute();
            result.Adep = route.AdepId;
            result.Dest = route.DestId;
            result.FL = route.CruiseFL;
            result.FL = route.FL;
            result.Distance = route.Distance;
            result.Route = route.Route;
            result.LastUsedDate = route.LastUsedDate;
            return result;
        }

        /// <summary>
        /// Band of flight levels a route must fall in; 999 serves as the open upper end for high
        /// planned levels.
        /// </summary>
        private class FlightLevelLimit
        {
            public int MaxFlightLevel { get; set; }
            public int MinFlightLevel { get; set; }
        }
    }
}
