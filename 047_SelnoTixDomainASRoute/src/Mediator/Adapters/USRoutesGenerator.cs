/*
 * Fetches stored routes between two airports from a route web service opened for the given user,
 * and maps each result into a clsStoredRoute. FindRoutes holds the service client only for the one
 * query, then converts the returned list after the client is disposed.
 */
using System.Collections.Generic;
using System.Linq;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.USRouteServiceReference;
using SelnoTix.StoredRoutesFoundation;

namespace SelnoTix.Domain.ASRoute.Mediator.Adapters
{
    public class USRoutesGenerator
    {
        public USRoutesGenerator() { }
        public List<clsStoredRoute> FindRoutes(string departureAirport, string destinationAirport, IUser user)
        {
            List<StoredRoute> storedRoutesFound;

            // The client is disposed when this block ends, so the list it returned is read only
            // after disposal.
            using (var client = WebServiceFactoryFacade.GetUSRouteService(user))
            {
                storedRoutesFound = client.FindRoutes(departureAirport, destinationAirport);
            }

            // An empty result yields an empty list, and each converted route carries the caller's
            // airport codes.
            return storedRoutesFound
                .Select(route =>
                {
                    return ConvertRoute(departureAirport, destinationAirport, route);
                })
                .ToList();
        }

        private clsStoredRoute ConvertRoute(string departureAirport, string destinationAirport, StoredRoute route)
        {
            return new clsStoredRoute
            {
                Adep = departureAirport,
                Dest = destinationAirport,
                FL = GetUniqueFlightLevel(route),
                MinFL = GetMinFlightLevel(route),
                MaxFL = GetMaxFlightLevel(route),
                Route = route.Route,
            };
        }

        /// <summary>
        /// FL is filled from the minimum flight level, the same value that MinFL gets.
        /// </summary>
        private string GetUniqueFlightLevel(StoredRoute route)
        {
            return route.MinFlightLevel.ToString();
        }

        private string GetMinFlightLevel(StoredRoute route)
        {
            return route.MinFlightLevel.ToString();
        }

        private string GetMaxFlightLevel(StoredRoute route)
        {
            return route.MaxFlightLevel.ToString();
        }
    }
}
