/*
 * Declares one factory method that yields an IFlightRouteNavigationData for a user and a departure
 * time.
 */
using ASInterfaces.UserInterfaces;
using System;

namespace SelnoTix.Domain.ASRoute.FlightRouteController.FlightRouteNavigationData
{
    /// <summary>
    /// What callers reach through FlightRouteNavigationDataFactory.
    /// </summary>
    public interface IFlightRouteNavigationDataFactory
    {
        IFlightRouteNavigationData CreateFlightRouteNavigationData(IUser user, DateTime departureTime);
    }
}
