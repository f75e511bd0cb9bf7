using SelnoTix.Utility.AtcRouteResolver.Contract;
using SelnoTix.Utility.AtcRouteResolver.Graph;
using SelnoTix.Utility.AtcRouteResolver.Models;

namespace SelnoTix.Utility.AtcRouteResolver
{
    /// <summary>
    /// Outcome of handling one route element; Unprocessed means the handler did not apply.
    /// </summary>
    enum HandlingStatus
    {
        Unprocessed,
        FullySuccessful,
        PartiallySuccessful,
        Failed
    }

    interface IAtcElementHandlerCommon
    {
        ElementHandlingResult Handle(AtcElement current, Graph<RoutePoint> graph);
    }
}
