/*
 * Declares one factory method that yields an IFlightRouteController for a user, a departure time
 * and the departure and destination airports.
 */
using System;

namespace SelnoTix.Domain.ASRoute.FlightRouteController
{
    /// <summary>
    /// What callers reach through FlightRouteControllerFactory.
    /// </summary>
    public interface IFlightRouteControllerFactory
    {
        IFlightRouteController CreateFlightRouteController(global::ASInterfaces.UserInterfaces.IUser user, DateTime departureTime, SelnoTix.NavigationDatabase.Interfaces.IAirport departureAirport, SelnoTix.NavigationDatabase.Interfaces.IAirport destinationAirport);
    }
}
