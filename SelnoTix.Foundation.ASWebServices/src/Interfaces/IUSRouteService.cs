using System;
using System.Collections.Generic;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.USRouteServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface IUSRouteServiceFactory
    {
        /// <summary>
        /// A client of the US route service that calls for the given user.
        /// </summary>
        IUSRouteService GetUSRouteService(IUser user);
    }

    public interface IUSRouteService : IDisposable
    {
        List<StoredRoute> FindRoutes(string departureAirport, string destinationAirport);
    }
}
