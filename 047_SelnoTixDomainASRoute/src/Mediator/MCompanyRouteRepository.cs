/*
 * Exposes company routes by forwarding almost every call to a route-foundation adapter, cast to
 * the company adapter type on each call. Beyond forwarding it selects routes for a flight: the
 * private GetRoutesForFlight loads all routes through GetAllRoutes and filters by airports,
 * aircraft route type and flight-level band. The public overload then narrows that list by day of
 * week and validity dates, and can log the candidates with the search parameters.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.StoredRoutesFoundation;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASRoute.Mediator
{
    public class MCompanyRouteRepository : IMRouteRepository
    {
        /// <summary>
        /// Held as the interface, but GetAdapter casts it on each call, so a different adapter type
        /// passes the constructor and fails only on first use.
        /// </summary>
        private readonly IMRouteFoundationAdapter adapter;

        public MCompanyRouteRepository(IMRouteFoundationAdapter adapter)
        {
            this.adapter = adapter;
        }

        public RouteRepositoryResult GetAllRoutes(DateTime time)
        {
            // Always asks the adapter with forceLoad set, whatever the time argument.
            var routes = GetAllClsStoredRoute(true);
            // Read after the load, then returned together with the routes.
            var errors = GetAdapter().RouteFoundationErrors;

            return new RouteRepositoryResult{Routes = routes, Errors = errors};
        }

        /// <summary>
        /// Read from the adapter on every access, not cached.
        /// </summary>
        public string CompanyRouteFileName => GetAdapter().CompanyRouteFileName;

        /// <summary>
        /// Create a backup of the actual Company Route Foundation file.
        /// </summary>
        public void CreateCompanyRouteBackup()
        {
            GetAdapter().CreateCompanyRouteBackup();
        }

        public bool DoesRouteExist(string routeUniqueId)
        {
            return GetAdapter().DoesRouteExist(routeUniqueId);
        }

        public bool DoesOtherRouteExist(string depIcaoCode, string destIcaoCode, 
            string routeType, string routeVariant,string notEquelsRouteUniqueId)
        {
            return GetAdapter().DoesOtherRouteExist(depIcaoCode, destIcaoCode, 
                                                    routeType, routeVariant, notEquelsRouteUniqueId); 
        }

        public bool DoesCityPairRouteExist(string depIcaoCode, string destIcaoCode)
        {
            return GetAdapter().DoesCityPairRouteExist(depIcaoCode, destIcaoCode);
        }

        public bool IsRouteVariantValid(string routeVariant)
        {
            return GetAdapter().IsRouteVariantValid(routeVariant);
        }

        public string GetNextRouteVariant(string depIcaoCode, string destIcaoCode)
        {
            return GetAdapter().GetNextRouteVariant(depIcaoCode, destIcaoCode);
        }

        public clsStoredRoute GetClsStoredRoute(string routeUniqueId)
        {
            return GetAdapter().GetClsStoredRoute(routeUniqueId);
        }

        /// <summary>
        /// Get a Route record
        /// </summary>
        public ClsRouteListItem GetClsRouteListItem(string routeUniqueId)
        {
            return GetAdapter().GetClsRouteListItem(routeUniqueId);
        }

        /// <summary>
        /// Get all Company Routes
        /// </summary>
        public IEnumerable<clsStoredRoute> GetAllClsStoredRoute(bool forceLoad = false)
        {
            // forceLoad defaults to false here, while GetAllRoutes passes true.
            var result = GetAdapter().GetAllClsStoredRoute(forceLoad);
            return result;
        }

        /// <summary>
        /// Get all Route records list
        /// </summary>
        public IEnumerable<ClsRouteListItem> GetAllClsRouteListItem(bool forceLoad = false)
        {
            return GetAdapter().GetAllClsRouteListItem(forceLoad);
        }

        public string CreateRoute(EFlightRoute route, string routeType, string routeVariant, string remarks, string SIDIdent, string STARIdent)
        {
            return GetAdapter().CreateRoute(route, routeType, routeVariant, remarks, SIDIdent, STARIdent);
        }

        public string CreateRoute(ClsRouteListItem route)
        {
            return GetAdapter().CreateRoute(route);
        }

        /// <summary>
        /// Update an existing Route with route data
        /// </summary>
        public void UpdateRoute(ClsRouteListItem route)
        {
            GetAdapter().UpdateRoute(route);
        }

        /// <summary>
        /// Delete an existing Route
        /// </summary>
        public bool DeleteRoute(string routeUniqueId)
        {
            return GetAdapter().DeleteRoute(routeUniqueId);
        }

        /// <summary>
        /// Save all routes
        /// </summary>
        public void SaveAllRoutes(List<ClsRouteListItem> routeList)
        {
            GetAdapter().SaveAllRoutes(routeList);
        }

        /// <summary>
        /// Save routes as default routes
        /// </summary>
        /// <param name="saveRoutes">Routes to save. <see cref="EFlightRoute"/> </param>
        public void SaveAsDefaultRoutes(IEnumerable<EFlightRoute> saveRoutes)
        {
            GetAdapter().SaveAsDefaultRoutes(saveRoutes);
        }
        #region ASRoute v0.2

        /// <summary>
        ///  Retrieves routes for a flight
        /// </summary>        
        private IEnumerable<clsStoredRoute> GetRoutesForFlight(IAirport departureAirport,
                                                               IAirport destinationAirport,
                                                               int flightLevel,
                                                               IEAircraft aircraft)
        {
            var routeDate = DateTime.Now;
            // Each call reloads the full company route set before filtering.
            var routes = GetAllRoutes(routeDate).Routes;

            // Airports match by exact, case-sensitive string equality; an empty aircraft route
            // type accepts any type. Because && binds tighter than ||, the level clause reads
            // (minOK || fl==0) && maxOK || MaxFL=="0" || fl==0: empty MinFL counts as 0 and empty
            // MaxFL as 999, so fl 350 with MinFL "300" and no MaxFL passes, a MaxFL of "0" accepts
            // any level, and fl 0 accepts every route. A non-numeric MinFL or MaxFL makes
            // int.Parse throw.
            var query = routes.Where(route =>
                                         route.Adep == departureAirport.Identifier &&
                                         route.Dest == destinationAirport.Identifier &&
                                         (string.IsNullOrEmpty(aircraft.RouteType) || 
                                          route.RouteType == aircraft.RouteType) &&
                                         (((string.IsNullOrEmpty(route.MinFL) ? 0 : int.Parse(route.MinFL)) <= flightLevel || 
                                           flightLevel == 0) &&
                                          (string.IsNullOrEmpty(route.MaxFL) ? 999 : int.Parse(route.MaxFL)) >= flightLevel || 
                                          !string.IsNullOrEmpty(route.MaxFL) && int.Parse(route.MaxFL) == 0 || flightLevel == 0)
                                    ).ToList();
            // ToList runs the filter once, so later enumeration does not repeat the parsing.
            return query;
        }

        /// <summary>
        /// Build the log text for routes
        /// </summary>
        private string LogRoutesForFlight(IEnumerable<clsStoredRoute> routes,
                                          IAirport departureAirport,
                                          IAirport destinationAirport,
                                          int flightLevel,
                                          IEAircraft aircraft,
                                          DateTime departureDateTime,
                                          string result)
        {
            var sb = new System.Text.StringBuilder();
            // The caller's result text is the first line, ahead of the search parameters.
            sb.AppendLine(result);
            // STD is printed to the minute; the aircraft route type is quoted so an empty value is
            // visible.
            var logStr = $"Search parameters: Dep={departureAirport.Identifier} - Dest={destinationAirport.Identifier} - STD={departureDateTime:yyyyMMdd HH:mm} - FL={flightLevel} - AC6_RouteType='{aircraft.RouteType}'";
            sb.AppendLine(logStr);
            var cnt = 1;
            foreach (var route in routes)
            {
                // Empty fields print the defaults the filter assumes ("0" and "999" for the
                // levels); validity dates are truncated to the day, so their time part always
                // shows 00:00.
                logStr = $"{cnt} - Name='{(string.IsNullOrEmpty(route.Name)?"?":route.Name)}' - Type='{(string.IsNullOrEmpty(route.RouteType)?" ":route.RouteType) }' - Variant='{(string.IsNullOrEmpty(route.RouteVariant)?" ":route.RouteVariant)}' - MinFL={(string.IsNullOrEmpty(route.MinFL)?"0":route.MinFL)} - MaxFL={(string.IsNullOrEmpty(route.MaxFL)?"999":route.MaxFL)} - DOW='{route.DOW}' - ValidFrom={route.ValidFrom.Date:yyyyMMdd HH:mm} - ValidTo={route.ValidTo.Date:yyyyMMdd HH:mm} - Route='{route.Route}'";
                sb.AppendLine(logStr);
                // Numbering starts at 1 and follows enumeration order.
                cnt++;
            }
            return sb.ToString();
        }

        /// <summary>
        /// Retrieves routes for a flight
        /// </summary>        
        public IEnumerable<clsStoredRoute> GetRoutesForFlight(IAirport departureAirport,
                                                              IAirport destinationAirport,
                                                              int flightLevel,
                                                              IEAircraft aircraft,
                                                              DateTime departureDateTime,
                                                              ASLog log = null)
        {
            var query = GetRoutesForFlight(departureAirport, destinationAirport, flightLevel, aircraft);
            // A DOW containing '0' or '8' is always rejected; otherwise the departure weekday must
            // be among the converted days, or the converted set must be empty, meaning every day.
            // The validity window compares dates only and is inclusive, so a route whose ValidTo
            // falls on the departure date still passes; DateTime.MinValue and DateTime.MaxValue
            // mark open bounds.
            var allowedRoutes = query.Where(route => !route.DOW.Contains("0") && !route.DOW.Contains("8") &&
                    (SelnoTix.Foundation.PelroVo.ASCSVHelper.ConvertWeekOfDayString(route.DOW).Contains(departureDateTime.DayOfWeek) ||
                     SelnoTix.Foundation.PelroVo.ASCSVHelper.ConvertWeekOfDayString(route.DOW).Count == 0) &&
                                                             (DateTime.Compare(departureDateTime.Date, route.ValidFrom.Date) >= 0 ||
                                                              DateTime.Compare(route.ValidFrom.Date, DateTime.MinValue.Date) == 0) &&
                                                             (DateTime.Compare(departureDateTime.Date, route.ValidTo.Date) <= 0 ||
                                                              DateTime.Compare(route.ValidTo.Date, DateTime.MaxValue.Date) == 0))
                                     .ToList();
            // Logging happens only when the caller supplies a logger.
            if (log != null)
            {
                var result = "...";
                // The "None routes found!" header depends on the day/date-filtered list.
                if (allowedRoutes.Count == 0)
                {
                    result = "None routes found!";
                }
                // The logged list is the level-filtered candidates, before the day and date
                // filter, so it can include routes that were dropped.
                var logStr = LogRoutesForFlight(query, departureAirport, destinationAirport,
                                    flightLevel, aircraft, departureDateTime, result);
                log.InfoFormat("{0}", logStr); 
            }
            return allowedRoutes;
        }

        #endregion

        /// <summary>
        /// Get Company Route validate informations
        /// </summary>
        /// <returns>parameters in Dictionary</returns>
        public Dictionary<string, CompanyRouteValidateInfo> GetValidateInfoList()
        {
            // Returns the adapter property as-is; no copy is made here.
            return GetAdapter().GetValidateInfoList;
        }

        public void Clean()
        {
            GetAdapter().Clean();
        }

        private MCompanyRouteAdapter GetAdapter()
        {
            // A direct cast: an adapter of any other type throws InvalidCastException here.
            return (MCompanyRouteAdapter)adapter;
        }
    }
}
