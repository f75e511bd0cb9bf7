using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASRoute
{
    /// <summary>
    /// A source of stored routes: the company route file or the standard routes of the nav database.
    /// </summary>
    public interface IMRouteFoundationAdapter
    {
        IEnumerable<clsStoredRoute> LoadAllRoutes(bool forceLoad, DateTime time);

        IEnumerable<string> RouteFoundationErrors { get; }
    }
}
