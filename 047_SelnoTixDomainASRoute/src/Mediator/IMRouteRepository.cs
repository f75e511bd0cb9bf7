using System;

namespace SelnoTix.Domain.ASRoute.Mediator
{
    /// <summary>
    /// The routes of one location, company or standard.
    /// </summary>
    public interface IMRouteRepository
    {
        RouteRepositoryResult GetAllRoutes(DateTime time);
    }
}
