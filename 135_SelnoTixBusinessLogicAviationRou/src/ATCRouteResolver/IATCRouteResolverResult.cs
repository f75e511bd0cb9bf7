/*
 * Outcome of one route resolution: a success flag, error texts, the input route string, the
 * rounded distance and the converted route points.
 */
using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;

namespace SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver
{
    public interface IATCRouteResolverResult
    {
        bool ResolveSuccess { get; set; }
        string ResolveError { get; set; }
        string ATCRoute { get; set; }
        double RouteDistance { get; set; }
        ResolvedATCRoute ResolvedRoute { get; set; }
        string ATCRouteError { get; set; }
        
    }
}
