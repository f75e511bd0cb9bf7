/*
 * Composes the final point list from resolved points and a current speed and altitude. It also
 * turns route elements into strings with missing direct segments added.
 */
using System.Collections.Generic;
using SelnoTix.Utility.AtcRouteResolver.Contract;
using SelnoTix.Utility.AtcRouteResolver.Models;

namespace SelnoTix.Utility.AtcRouteResolver
{
    interface IFinalRouteHandler
    {
        List<RoutePoint> ComposeFinalRoute(IList<RoutePoint> routePoints, string currentSpeed, string currentAltitude);
        List<string> AddMissingDirects(List<AtcElement> atcElements);
    }
}
