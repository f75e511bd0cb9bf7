/*
 * Immutable pair of a resolved ATC route and its specific route type, set once in the constructor
 * and exposed through get-only properties.
 */
using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;

namespace SelnoTix.Domain.ASRoute.Route_entities
{
    public class DraftRoute
    {
        public ResolvedATCRoute ResolvedRoute { get; }

        public SpecificRouteType SpecificRoutetype { get; }

        public DraftRoute(ResolvedATCRoute resolvedRoute, SpecificRouteType specificRoutetype)
        {
            ResolvedRoute = resolvedRoute;
            SpecificRoutetype = specificRoutetype;
        }
    }
}
