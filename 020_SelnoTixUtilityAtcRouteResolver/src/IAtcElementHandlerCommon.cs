using SelnoTix.Utility.AtcRouteResolver.Contract;
using SelnoTix.Utility.AtcRouteResolver.Graph;
using SelnoTix.Utility.AtcRouteResolver.Models;

namespace SelnoTix.Utility.AtcRouteResolver
{
    /// <summary>
    /// Outcome of handling one route element; Skipped means the handler did not apply.
    /// </summary>
    enum HandlingStatus
    {
        Skipped,
        FullySuccessful,
        PartiallySuccessful,
        Failed
    }

    interface IAtcElementHandlerCommon
    {
        ElementHandlingResult Handle(AtcElement current, Graph<RoutePoint> graph);
    }
}
