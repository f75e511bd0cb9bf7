/*
 * Validates route rows against a navigation data set. Each row is converted to a ClsRouteListItem
 * and checked with CompanyRoutesEditorManager.ValidateRoute under administration access, and the
 * outcome is copied back onto the row. Rows whose result has no Failed value are left as they
 * were.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Entity;
using ASInterfaces.UserInterfaces;
using System.Collections.Generic;

namespace SelnoTix.RouteEditor.ViewModel
{
    internal class RouteValidator
    {
        public void ValidateRoutes(IUser user, IEnumerable<RouteListViewItem> routeList, INAVDataSet navDataSet)
        {
            foreach (var routeListItem in routeList)
            {
                ClsRouteListItem clsRouteListItem = ConvertRoute(routeListItem, user);
                if (clsRouteListItem != null)
                {
                    CompanyRoutesEditorManager.ValidateRoute(user, CompanyRoutesEditorProgramAccessTypes.Administration,
                        clsRouteListItem, navDataSet, true);

                    // When Failed is true, IsValid becomes false and the error text is kept; a
                    // valid route clears any old error. The data set name and the validity dates
                    // of the converted item are copied too, which marks the row dirty if tracking
                    // is on.
                    if (clsRouteListItem.Failed.HasValue)
                    {
                        routeListItem.IsValid = !clsRouteListItem.Failed.Value;
                        routeListItem.LastValidatedErrorString = routeListItem.IsValid.Value ? null : clsRouteListItem.ValidateError;
                        routeListItem.LastValidatedWithNavCycle = navDataSet.Name;
                        routeListItem.ValidFromDate = clsRouteListItem.ValidFrom;
                        routeListItem.ValidToDate = clsRouteListItem.ValidTo;
                    }
                }
            }
        }

        private ClsRouteListItem ConvertRoute(RouteListViewItem route, IUser user)
        {
            if (route == null)
            {
                return null;
            }

            // InitialFlightlevel must not be null here, because its Level is read directly. A
            // missing SID or STAR becomes an empty string.
            ClsRouteListItem clsRoute = new ClsRouteListItem("", 0, route.DepartureAirport, route.DestinationAirport, route.ATCRoute, user.CurrentAccount.Name, route.InitialFlightlevel.Level.ToString(), "","", route.Name)
            {
                SIDIdent = route.SID  ??  string.Empty,
                STARIdent = route.STAR ?? string.Empty
            };

            return clsRoute;
        }
    }
}
