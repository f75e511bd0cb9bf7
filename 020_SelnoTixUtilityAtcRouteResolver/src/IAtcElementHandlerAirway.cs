/*
 * Extends the common element handler with expansion of an airway identifier, between an entry and
 * an exit point, into route points.
 */
using System.Collections.Generic;
using SelnoTix.Utility.AtcRouteResolver.Contract;
using SelnoTix.Utility.AtcRouteResolver.Graph;
using SelnoTix.Utility.AtcRouteResolver.Models;

namespace SelnoTix.Utility.AtcRouteResolver
{
    interface IAtcElementHandlerAirway : IAtcElementHandlerCommon
    {
        IEnumerable<RoutePoint> ResolveAirway(string identifier, string entryPoint, string exitPoint);
    }
}
