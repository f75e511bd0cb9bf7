/*
 * Handles a STAR element using the destination point and the SID and STAR choices, working against
 * the route graph. It stands apart from the common handler.
 */
using SelnoTix.Utility.AtcRouteResolver.Contract;
using SelnoTix.Utility.AtcRouteResolver.Graph;
using SelnoTix.Utility.AtcRouteResolver.Models;

namespace SelnoTix.Utility.AtcRouteResolver
{
    interface IAtcElementHandlerStar
    {
        ElementHandlingResult Handle(AtcElement current, RoutePoint destination, SidStarInfo sidStar,
            Graph<RoutePoint> graph);
    }
}
