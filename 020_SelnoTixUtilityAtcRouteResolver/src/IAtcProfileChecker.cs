/*
 * Checks a list of route points against a profile and returns a list of points.
 */
using System.Collections.Generic;
using SelnoTix.Utility.AtcRouteResolver.Contract;

namespace SelnoTix.Utility.AtcRouteResolver
{
    interface IAtcProfileChecker
    {
        IList<RoutePoint> CheckProfile(IList<RoutePoint> routePoints);
    }
}
