/*
 * Resolves an ATC route string between two airports through an external route resolver, and
 * answers lookup queries about airways, waypoints, SIDs and STARs for route entry. Most lookups
 * reach the navigation data through the single injected lookup service. They cast it either to the
 * resolver's lookup interface or to the concrete NavLookupService for the bulk GetAll queries.
 * Resolution runs down the overload chain to the string-level overload, which turns the resolver's
 * outcome into an ATCRouteResolverResult and, on success, sums great-circle legs into
 * RouteDistance. FIR lists are then derived from a resolved route against the navigation
 * repository taken for a given date.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Business.Logic.Aviation.Route.Converter;
using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.NavLookup;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Legacy.Navigation;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using AtcResolver = SelnoTix.Utility.AtcRouteResolver;


namespace SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver
{
    /// <summary>
    /// Holds no state besides the lookup service. Each resolution builds a fresh RouteResolver, so
    /// repeated calls on one instance do not share resolver state.
    /// </summary>
    public class ATCRouteResolverManager : IATCRouteResolver
    {
        /// <summary>
        /// Set once by the constructor. A null value makes resolution return a failure result
        /// instead of resolving.
        /// </summary>
        private IPPS8NavLookupService m_NavLookupService;

        public ATCRouteResolverManager(IPPS8NavLookupService navLookupService)
        {
            m_NavLookupService = navLookupService;
        }


        /// <summary>
        /// Forwards with a fresh SidStarInfo, so no SID or STAR is named and both strategies are
        /// None.
        /// </summary>
        public IATCRouteResolverResult ResolveAtcRoute(string departureAirportIdentifier, string destinationAirportIdentifier,
                                                       string atcRoute,
                                                       int initialFlightLevel)
        {
            return ResolveAtcRoute(departureAirportIdentifier, destinationAirportIdentifier,atcRoute, initialFlightLevel, new SidStarInfo());
        }

        /// <summary>
        /// String-level counterpart of the overload above; the level text is passed through
        /// unchanged, together with a default SidStarInfo.
        /// </summary>
        public IATCRouteResolverResult ResolveAtcRoute(string departureAirportIdentifier, string destinationAirportIdentifier,
                                                       string atcRoute,
                                                       string initialFlightLevel)
        {
            return ResolveAtcRoute(departureAirportIdentifier, destinationAirportIdentifier, atcRoute, initialFlightLevel, new SidStarInfo());
        }

        public IATCRouteResolverResult ResolveAtcRoute(string departureAirportIdentifier, string destinationAirportIdentifier, string atcRoute, int initialFlightLevel, SidStarInfo sidStarInfo)
        {
            // Builds the level text by prefixing F, so 350 becomes "F350" before reaching the
            // string overload.
            var flightLevelValue = "F" + initialFlightLevel.ToString();

            return ResolveAtcRoute(departureAirportIdentifier, destinationAirportIdentifier, atcRoute, flightLevelValue, sidStarInfo);
        }

        public IATCRouteResolverResult ResolveAtcRoute(string departureAirportIdentifier, string destinationAirportIdentifier, string atcRoute, string initialFlightLevel, SidStarInfo sidStarInfo)
        {
            // ATCRoute echoes the input even when resolution fails, so callers can show what was
            // attempted.
            var result = new ATCRouteResolverResult()
                             {
                                 ATCRoute = atcRoute
                             };
            // Without a lookup service the method reports failure in the result instead of
            // throwing.
            if (m_NavLookupService == null)
            {
                result.ResolveSuccess = false;
                result.ResolveError = "No NavLookup defined!";
                return result;
            }
            try
            {
                // The same service object is handed to both the resolver and the converter, so
                // points are resolved and converted against the same navigation data.
                var navLookupService = m_NavLookupService as AtcResolver.INavLookupService;

                var resolver = new AtcResolver.RouteResolver(navLookupService);

                // ATCRouteConverter.GetSidStarInfo maps this layer's SidStarInfo onto the
                // resolver's own type before the call.
                var resolverResult = resolver.ResolveAtcRoute(departureAirportIdentifier, destinationAirportIdentifier, atcRoute, initialFlightLevel, ATCRouteConverter.GetSidStarInfo(sidStarInfo));

                

                // Three outcome types are handled. A partial success is treated like a failure,
                // leaving ResolvedRoute null and RouteDistance zero. An outcome matching none of
                // them leaves ResolveSuccess false with no error text.
                if (resolverResult is AtcResolver.Contract.ResolveFailure)
                {
                    result.ResolveSuccess = false;
                    // The null-conditional leaves the error text null when the failure carries no
                    // error collection; ATCRouteError mirrors the same text.
                    result.ResolveError = (resolverResult as AtcResolver.Contract.ResolveFailure).Errors?.ToErrorString();
                    result.ATCRouteError = result.ResolveError;
                }
                else if (resolverResult is AtcResolver.Contract.ResolvePartialSuccess)
                {
                    result.ResolveSuccess = false;
                    result.ResolveError = (resolverResult as AtcResolver.Contract.ResolvePartialSuccess).Errors?.ToErrorString();
                    result.ATCRouteError = result.ResolveError;
                    
                }
                else if (resolverResult is AtcResolver.Contract.ResolveSuccess)
                {
                    var successResult = resolverResult as AtcResolver.Contract.ResolveSuccess;
                    // The route is converted first because the distance below is computed from the
                    // converted points.
                    result.ResolvedRoute = ATCRouteConverter.ConvertATCRoute(successResult.Route, navLookupService);
                    result.ResolveSuccess = true;
                    // Math.Round with zero decimals uses banker's rounding, so a sum of 1234.5
                    // gives 1234 and 1235.5 gives 1236.
                    result.RouteDistance = Math.Round(CalculateRouteDistance(result.ResolvedRoute), 0);
                }
            }
            catch (ApplicationException)
            {
                // ApplicationException and its subclasses propagate unchanged.
                throw;
            }
            catch (Exception e)
            {
                // Any other exception is rethrown as a plain Exception whose message gets the
                // "ValidateRoute error: " prefix; only the message text is carried over.
                throw new Exception("ValidateRoute error: " + e.Message);
            }
            return result;
        }

        public IEnumerable<string> GetWaypointsOnAirway(string airwayIdentifier)
        {
            // Collects point identifiers across all directed portions of the airway. The
            // dictionary serves only as a set, so an identifier shared by several portions appears
            // once.
            var airway = (m_NavLookupService as AtcResolver.INavLookupService).GetAirway(airwayIdentifier);

            var result = new Dictionary<string,string>();
            
            foreach (var dirRoutePortion in airway.DirectedRoutePortions)
            {
                foreach (var routePoint in dirRoutePortion.ConnectedPoints)
                {
                    if (!result.ContainsKey(routePoint.Identifier))
                    {
                        result.Add(routePoint.Identifier, routePoint.Identifier);
                    }
                }
            }

            return result.Keys;
        }

        public bool IsAirway(string airwayIdentifier)
        {
            return (m_NavLookupService as AtcResolver.INavLookupService).IsAirway(airwayIdentifier);
        }

        public IEnumerable<string> GetAirwaysWithWaypoint(string waypointIdentifier)
        {
            // The bulk query needs the concrete NavLookupService. Its entries pair an airway
            // identifier key with the list of airway records under it.
            var allAirways = (m_NavLookupService as NavLookup.NavLookupService).GetAllAirways();
            var result = new Dictionary<string, string>();
            // An airway identifier is returned when any of its records contains the waypoint.
            foreach (var airways in allAirways.Where(a => DoesAirwaysUseWaypoint(a.Value, waypointIdentifier)))
            {
                if (!result.ContainsKey(airways.Key))
                {
                    result.Add(airways.Key, airways.Key);
                }
            }
            return result.Keys;

        }

        /// <summary>
        /// Returns false for a null or empty list or an empty identifier. Null records and null
        /// points are skipped, and the identifier match is exact and case-sensitive.
        /// </summary>
        private bool DoesAirwaysUseWaypoint(List<IAirway> airways, string waypointIdentifier)
        {
            if (airways == null || !airways.Any() || string.IsNullOrEmpty(waypointIdentifier))
                return false;
            return airways.Any(a => a != null && a.Points != null && a.Points.Any(p => p != null && p.Identifier == waypointIdentifier));
        }

        public bool IsWaypoint(string waypointIdentifier)
        {
            return (m_NavLookupService as AtcResolver.INavLookupService).IsWaypoint(waypointIdentifier);
        }
        public bool IsPosition(string waypointIdentifier)
        {
            // Empty input is rejected here before reaching clsPosition.IsPosition.
            if (string.IsNullOrEmpty(waypointIdentifier)) return false;
            return clsPosition.IsPosition(waypointIdentifier);
        }


        public IEnumerable<string> GetSidEndPoints(string sidIdentifier, string departureAirportIdentifier)
        {
            // Queries the SID with empty transition and runway, so the lookup is not narrowed to
            // one runway. The result is the last point of each returned path.
            var paths = (m_NavLookupService as AtcResolver.INavLookupService).GetSid(sidIdentifier, String.Empty, departureAirportIdentifier, ""); ;

            var ids = new List<string>();
            // Null or empty results give an empty list. Paths without points are skipped, and
            // duplicate end points are kept, one per path.
            if (paths == null || !paths.Any()) return ids;
            foreach (var path in paths.Where(p => p.Points != null && p.Points.Any()))
            {
                ids.Add(path.Points.Last().Identifier);
            }
            return ids;
        }

        public IEnumerable<string> GetSidsStartingWith(string sidIdentifierStart, string departureAirportIdentifier)
        {
            var allSids = (m_NavLookupService as NavLookup.NavLookupService).GetAllSids(departureAirportIdentifier);
            // string.StartsWith(string) is case-sensitive and culture-sensitive, and the filter
            // runs lazily when the caller enumerates. An empty prefix matches every SID at the
            // airport.
            return allSids.Keys.Where(k => k.StartsWith(sidIdentifierStart));
        }

        public IEnumerable<string> GetStarsStartingAtPoint(string waypointIdentifier, string destinationAirportIdentifier)
        {
            // Only STAR paths whose first point is the waypoint count. Each STAR key is added once
            // even if several of its paths start there.
            var allStars = (m_NavLookupService as NavLookup.NavLookupService).GetAllStars(destinationAirportIdentifier);
            var result = new Dictionary<string, string>();
            if (allStars == null || !allStars.Any()) return result.Keys;
            foreach (var star in allStars)
            {
                if (star.Value != null && star.Value.Any())
                {
                    foreach (var path in star.Value)
                    {
                        if (path.Points != null && path.Points.Any() && path.Points.First().Identifier == waypointIdentifier && !result.ContainsKey(star.Key))
                        {
                            result.Add(star.Key, star.Key);
                        }
                    }
                }
            }
            return result.Keys;
        }

        public bool IsSID(string sidIdentifier, string departureAirportIdentifier)
        {
            return (m_NavLookupService as AtcResolver.INavLookupService).IsSID(sidIdentifier, departureAirportIdentifier);
            
        }

        public bool IsSTAR(string starIdentifier, string destinationAirportIdentifier)
        {
            return (m_NavLookupService as AtcResolver.INavLookupService).IsSTAR(starIdentifier, destinationAirportIdentifier);
        }

        public IEnumerable<string> GetWaypointsOnAirwayStartingWith(string airwayIdentifier, string waypointIdentifierStart)
        {
            var airway = (m_NavLookupService as AtcResolver.INavLookupService).GetAirway(airwayIdentifier);
            var result = new Dictionary<string, string>();
            // Portions are first narrowed to those with at least one matching identifier, then the
            // matching points inside them are collected, each identifier once. For example, prefix
            // "AB" keeps points ABC and ABD but not XAB.
            foreach (var dirRoutePortion in airway.DirectedRoutePortions.Where(a => a != null && a.ConnectedPoints != null && a.ConnectedPoints.Any(p => p != null && p.Identifier?.StartsWith(waypointIdentifierStart) == true)))
            {
                foreach (var routePoint in dirRoutePortion.ConnectedPoints.Where(p => p.Identifier.StartsWith(waypointIdentifierStart)))
                {
                    if (!result.ContainsKey(routePoint.Identifier))
                    {
                        result.Add(routePoint.Identifier, routePoint.Identifier);
                    }
                }
            }

            return result.Keys;
        }

        public IEnumerable<string> GetPointToPointConnection(string fromWaypointIdentifier, string toWaypointIdentifier)
        {
            // Airway entries are candidates only when their records contain both waypoints.
            var allAirways = (m_NavLookupService as NavLookup.NavLookupService).GetAllAirways();
            var result = new Dictionary<string, string>();
            foreach (var airways in allAirways.Where(a => DoesAirwaysUseWaypoint(a.Value, fromWaypointIdentifier) && DoesAirwaysUseWaypoint(a.Value, toWaypointIdentifier)))
            {
                foreach (var airway in airways.Value)
                {
                    // Both points must appear in the same airway record, in either order, for a
                    // connection such as "ABC UL5 DEF" to be added.
                    if (airway.Points.Any(p => p.Identifier == fromWaypointIdentifier))
                    {
                        if (airway.Points.Any(p => p.Identifier == toWaypointIdentifier))
                        {
                            var conn = fromWaypointIdentifier + " " + airways.Key + " " + toWaypointIdentifier;
                            if (!result.ContainsKey(conn))
                            {
                                result.Add(conn, conn);
                            }
                        }
                    }
                }
            }
            // With no shared airway the method still returns one entry, a direct leg such as "ABC
            // DCT DEF", so the result is never empty.
            if (!result.Any())
            {
                var conn = fromWaypointIdentifier + " DCT " + toWaypointIdentifier;
                result.Add(conn, conn);
            }
            return result.Keys;
        }


        /// <summary>
        /// Sums GCDistanceTo over consecutive point pairs in route order. The first point only
        /// seeds prevRoutePoint, so an empty or single-point route gives 0, and points A, B, C give
        /// AB plus BC.
        /// </summary>
        private double CalculateRouteDistance(ResolvedATCRoute resolvedroute)
        {
            var routeDistance = 0.00;
            ResolvedATCRoutePoint prevRoutePoint = null;
            foreach (var routePoint in resolvedroute.Route)
            {
                if (prevRoutePoint != null)
                {
                    var position1 = new clsPosition(prevRoutePoint.Lat, prevRoutePoint.Lon);
                    var position2 = new clsPosition(routePoint.Lat, routePoint.Lon);
                    var size = position1.GCDistanceTo(position2);
                    routeDistance += size;
                }
                prevRoutePoint = routePoint;
            }
            return routeDistance;
        }

        /// <summary>
        /// Single-leg form of the distance calculation, open to callers outside this class; a null
        /// endpoint yields 0 instead of an exception.
        /// </summary>
        public static double CalculateRouteDistance(ResolvedATCRoutePoint fromPoint, ResolvedATCRoutePoint toPoint)
        {
            if (fromPoint == null || toPoint == null)
            {
                return 0.00;
            }
            var position1 = new clsPosition(fromPoint.Lat, fromPoint.Lon);
            var position2 = new clsPosition(toPoint.Lat, toPoint.Lon);
            return position1.GCDistanceTo(position2);
        }

        public IEnumerable<EAirspace> GetFirListFromResolvedRoute(DateTime dateTime, IATCRouteResolverResult atcRouteResolverResult)
        {
            var firs = new List<EAirspace>();
            // A null result gives an empty list; otherwise the overload taking the resolved route
            // does the work.
            if (atcRouteResolverResult == null) return firs;
            return GetFirListFromResolvedRoute(dateTime, atcRouteResolverResult.ResolvedRoute);
        }

        /// <summary>
        /// Gets a list of fir's from the Resolved Route
        /// </summary>
        public IEnumerable<EAirspace> GetFirListFromResolvedRoute(DateTime dateTime, ResolvedATCRoute resolvedRoute)
        {
            var firs = new List<EAirspace>();
            if (resolvedRoute == null || !resolvedRoute.Route.Any()) return firs;
            // The navigation repository is obtained for the given date, and each point's FIR
            // identifier is matched against its airspaces.
            var repository = NavigationDataManagerAccessor.Instance(dateTime, true).Repository;
            foreach (var point in resolvedRoute.Route)
            {
                // Points without an FIR identifier are skipped. Each airspace is added once, at
                // its first appearance, so a route crossing FIRs X, Y, X yields X, Y.
                if (point != null && !string.IsNullOrEmpty(point.FIR))
                {
                    var fir = repository.Airspaces.FirstOrDefault(a => a.AirspaceIdentifier == point.FIR);
                    if (fir != null && !firs.Contains(fir)) firs.Add(fir);
                }
            }
            return firs;
        }
    }
}
