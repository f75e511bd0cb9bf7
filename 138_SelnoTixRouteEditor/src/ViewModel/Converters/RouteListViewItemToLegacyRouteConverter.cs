/*
 * Converts editor route items back into legacy route list records, the reverse of the two
 * legacy-to-view-item converters. Optional text fields fall back to empty strings, flight levels
 * are written as bare numbers, and validity is inverted back into a failed flag. An exception in
 * any item is logged at debug level and wrapped in
 * RouteListViewItemToLegacyRouteConverterException. ConvertRoutes wraps it once more, so one bad
 * item aborts the whole batch, with the per-item exception as the inner one.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.Pressure;

namespace SelnoTix.RouteEditor.ViewModel.Converters
{
    public class RouteListViewItemToLegacyRouteConverter
    {
        public IEnumerable<ClsRouteListItem> ConvertRoutes(IEnumerable<RouteListViewItem> routes)
        {
            try
            {
                // ConcurrentBag keeps no order, so the output records may not follow the order of
                // the input items.
                ConcurrentBag<ClsRouteListItem> concurrentBag = new ConcurrentBag<ClsRouteListItem>();

                if(routes == null)
                {
                    return concurrentBag;
                }

                foreach (RouteListViewItem routeListViewItem in routes)
                {
                    ClsRouteListItem legacyRoute = ConvertRoute(routeListViewItem);

                    // Null items produce null from ConvertRoute and are skipped rather than
                    // treated as errors.
                    if(legacyRoute != null)
                    {
                        concurrentBag.Add(legacyRoute);
                    }
                }

                return concurrentBag;
            }
            catch (Exception exception)
            {
                ASLogManager.Instance.GetLogger(typeof(RouteListViewItemToLegacyRouteConverter)).Debug("Error converting routes: " + exception.ToString());
                throw new RouteListViewItemToLegacyRouteConverterException("Error converting routes", exception);
            }
        }

        private ClsRouteListItem ConvertRoute(RouteListViewItem route)
        {
            try
            {
                if(route == null)
                {
                    return null;
                }

                // Name, type, both main airports, the ATC route and ValidateError are copied as
                // they are and may stay null. Other text fields become empty strings when null.
                // Levels are written as the plain ASFlightLevel.Level number with no prefix, and
                // missing levels become empty strings. Dates are copied whole, not cut to the date
                // part.
                ClsRouteListItem routItem = new ClsRouteListItem
                {
                    RouteName = route.Name,
                    RouteType = route.Type,
                    RouteVariant = route.Variant ?? string.Empty,
                    RouteUniqueId = route.RouteUniqueId ?? string.Empty,
                    Adep = route.DepartureAirport,
                    Dest = route.DestinationAirport,
                    Alt1 = route.Alternate1Airport ?? string.Empty,
                    Alt2 = route.Alternate2Airport ?? string.Empty,
                    Route = route.ATCRoute,
                    SIDIdent = route.SID ?? string.Empty,
                    STARIdent = route.STAR ?? string.Empty,
                    Remarks = route.Remarks ?? string.Empty,
                    Flightlevel = route.InitialFlightlevel == null ? string.Empty : ((ASFlightLevel)route.InitialFlightlevel).Level.ToString(),
                    Alt1FL = route.Alternate1Flightlevel == null ? string.Empty : ((ASFlightLevel)route.Alternate1Flightlevel).Level.ToString(),
                    Alt2FL = route.Alternate2Flightlevel == null ? string.Empty : ((ASFlightLevel)route.Alternate2Flightlevel).Level.ToString(),
                    MinFL = route.MinFlightlevel == null ? string.Empty : ((ASFlightLevel)route.MinFlightlevel).Level.ToString(),
                    MaxFL = route.MaxFlightlevel == null ? string.Empty : ((ASFlightLevel)route.MaxFlightlevel).Level.ToString(),
                    Failed = GetFailed(route.IsValid),
                    DOLF = route.DateOfLastFlight,
                    DOW = route.DayOfWeek ?? string.Empty,
                    ValidateError = route.LastValidatedErrorString,
                    ValidForNAVCycle = route.LastValidatedWithNavCycle ?? string.Empty,
                    UseSpecifiedATCRoutingForFiling = route.UseSpecifiedATCRoutingForFiling,
                    ValidFrom = route.ValidFromDate,
                    ValidTo = route.ValidToDate
                };

                return routItem;
            }
            catch (Exception exception)
            {
                // The item's Id goes into both the log line and the exception message, so the
                // failing route can be identified.
                ASLogManager.Instance.GetLogger(typeof(RouteListViewItemToLegacyRouteConverter)).Debug($"Error converting route with id: {route?.Id}: {exception.ToString()}");
                throw new RouteListViewItemToLegacyRouteConverterException($"Error converting route with id: {route?.Id}", exception);
            }
        }

        /// <summary>
        /// Inverse of the readers' mapping: valid true gives failed false, valid false gives failed
        /// true, and null stays null.
        /// </summary>
        private bool? GetFailed(bool? routeIsValid)
        {
            if(!routeIsValid.HasValue)
            {
                return null;
            }

            return !routeIsValid.Value;
        }
    }
}
