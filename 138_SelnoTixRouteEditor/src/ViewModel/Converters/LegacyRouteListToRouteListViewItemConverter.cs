/*
 * Turns legacy route list records into editor view items. Fields are copied one to one, stored
 * flight level strings are parsed, and the failed flag is inverted into a validity flag.
 * ConvertRoutes skips a null input and null records, so the result is never null but can be
 * shorter than the input. EnableIsDirty is called on each item only after every field has been
 * set.
 */
using System.Collections.Concurrent;
using System.Collections.Generic;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Utility.ASUnits.Pressure;

namespace SelnoTix.RouteEditor.ViewModel.Converters
{
    internal class LegacyRouteListToRouteListViewItemConverter
    {
        public IEnumerable<RouteListViewItem> ConvertRoutes(IEnumerable<ClsRouteListItem> routes)
        {
            // A ConcurrentBag gives no ordering guarantee, so callers must not expect the output
            // to follow the input order.
            ConcurrentBag<RouteListViewItem> concurrentBag = new ConcurrentBag<RouteListViewItem>();

            if(routes == null)
            {
                return concurrentBag;
            }

            foreach (ClsRouteListItem route in routes)
            {
                RouteListViewItem routeListViewItem = ConvertRoute(route);

                // ConvertRoute returns null only for a null record, and such records are dropped
                // here.
                if(routeListViewItem != null)
                {
                    concurrentBag.Add(routeListViewItem);
                }
            }

            return concurrentBag;
        }

        private RouteListViewItem ConvertRoute(ClsRouteListItem route)
        {
            if(route == null)
            {
                return null;
            }

            RouteListViewItem routeListViewItem = new RouteListViewItem
            {
                Name = route.RouteName,
                Type = route.RouteType,
                Variant = route.RouteVariant,
                RouteUniqueId = route.RouteUniqueId,
                DepartureAirport = route.Adep,
                DestinationAirport = route.Dest,
                Alternate1Airport = route.Alt1,
                Alternate2Airport = route.Alt2,
                ATCRoute = route.Route,
                SID = route.SIDIdent,
                STAR = route.STARIdent,
                Remarks = route.Remarks,
                InitialFlightlevel = GetFlightlevel(route.Flightlevel),
                Alternate1Flightlevel = GetFlightlevel(route.Alt1FL),
                Alternate2Flightlevel = GetFlightlevel(route.Alt2FL),
                MinFlightlevel = GetFlightlevel(route.MinFL),
                MaxFlightlevel = GetFlightlevel(route.MaxFL),
                IsValid = GetIsValid(route.Failed),
                ValidFromDate = route.ValidFrom.Date,
                ValidToDate = route.ValidTo.Date,
                DateOfLastFlight = route.DOLF.Date,
                DayOfWeek = route.DOW
            };

            // An empty validation error is stored as null, so "no error" has a single form on the
            // view item.
            routeListViewItem.LastValidatedErrorString = string.IsNullOrEmpty(route.ValidateError) ? null : route.ValidateError;
            routeListViewItem.LastValidatedWithNavCycle = route.ValidForNAVCycle;
            routeListViewItem.UseSpecifiedATCRoutingForFiling = route.UseSpecifiedATCRoutingForFiling;
            routeListViewItem.EnableIsDirty();

            return routeListViewItem;
        }

        /// <summary>
        /// Inverts the legacy failed flag into a validity flag and keeps null as unknown: failed
        /// true gives valid false, failed false gives valid true.
        /// </summary>
        private bool? GetIsValid(bool? routeFailed)
        {
            if(!routeFailed.HasValue)
            {
                return null;
            }

            return !routeFailed.Value;
        }

        /// <summary>
        /// Parses level texts such as "FL350", "F350" or "350" into 350. Empty, non-numeric or
        /// out-of-range text yields null. Both prefix checks run in turn, so "FLF350" also ends up
        /// as 350.
        /// </summary>
        private ASFeetFlightLevel GetFlightlevel(string flightlevelString)
        {
            if(string.IsNullOrEmpty(flightlevelString))
            {
                return null;
            }

            if(flightlevelString.StartsWith("FL"))
            {
                flightlevelString = flightlevelString.Substring(2);
            }

            if(flightlevelString.StartsWith("F"))
            {
                flightlevelString = flightlevelString.Substring(1);
            }

            if(int.TryParse(flightlevelString, out int fl))
            {
                // int.TryParse accepts a sign, so "-10" parses but is rejected here, and so is
                // "1000".
                if(fl >= 0 && fl <= 999)
                {
                    return new ASFeetFlightLevel(fl);
                }

                return null;
            }

            return null;
        }
    }
}
