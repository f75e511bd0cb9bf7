/*
 * Handles a SID element using the departure point and the SID and STAR choices, working against
 * the route graph. Unlike the airway handler, it does not extend the common handler.
 */
using SelnoTix.Utility.AtcRouteResolver.Contract;
using SelnoTix.Utility.AtcRouteResolver.Graph;
using SelnoTix.Utility.AtcRouteResolver.Models;

namespace SelnoTix.Utility.AtcRouteResolver
{
    interface IAtcElementHandlerSid
    {
        ElementHandlingResult Handle(AtcElement current, RoutePoint departure, SidStarInfo sidStar,
            Graph<RoutePoint> graph);
    }
}
