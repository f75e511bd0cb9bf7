/*
 * An element handler that can also apply a flight rule string to the route graph under
 * construction.
 */
using SelnoTix.Utility.AtcRouteResolver.Contract;
using SelnoTix.Utility.AtcRouteResolver.Graph;

namespace SelnoTix.Utility.AtcRouteResolver
{
    interface IAtcElementHandlerFlightRule:IAtcElementHandlerCommon
    {
        void AddFlightRule(string rule,Graph<RoutePoint> graph);
    }
}
