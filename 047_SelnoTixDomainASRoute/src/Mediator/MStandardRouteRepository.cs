/*
 * Loads standard routes from a route-foundation adapter for a given time and returns them with the
 * adapter's error messages, read right after the load. RouteRepositoryResult is that result pair,
 * also used by the company repository.
 */
using System;
using SelnoTix.StoredRoutesFoundation;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASRoute.Mediator
{
    public class MStandardRouteRepository : IMRouteRepository
    {
        private readonly IMRouteFoundationAdapter adapter;

        public RouteRepositoryResult GetAllRoutes(DateTime time)
        {
            // The time is forwarded to the adapter, with false as the first argument.
            var routes = adapter.LoadAllRoutes(false, time);
            var errors = adapter.RouteFoundationErrors;

            return new RouteRepositoryResult{Routes = routes, Errors = errors};
        }

        public MStandardRouteRepository(IMRouteFoundationAdapter adapter)
        {
            this.adapter = adapter;
        }
    }

    /// <summary>
    /// Both properties hold exactly what the adapter returned; nothing here checks them for null.
    /// </summary>
    public class RouteRepositoryResult
    {
        public IEnumerable<clsStoredRoute> Routes { get; set; }

        public IEnumerable<string> Errors { get; set; }
    }
}
