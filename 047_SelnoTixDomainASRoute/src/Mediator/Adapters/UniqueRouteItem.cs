/*
 * Carries a converted route with its rounded distance and ATC string, the keys used to drop
 * duplicates.
 */
using SelnoTix.StoredRoutesFoundation;

namespace SelnoTix.Domain.ASRoute.Mediator.Adapters
{
    internal class UniqueRouteItem
    {
        public clsStoredRoute Route { get; set; }

        public int RouteDistance { get; set; }

        public string ATCRoute { get; set; }
    }
}
