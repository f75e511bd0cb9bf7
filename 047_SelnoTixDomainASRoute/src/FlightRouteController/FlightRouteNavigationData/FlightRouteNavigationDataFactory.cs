/*
 * Creates a new FlightRouteNavigationData on each call for the given user and departure time, so
 * each instance holds its own caches and no-use maps.
 */
using ASInterfaces.UserInterfaces;
using System;

namespace SelnoTix.Domain.ASRoute.FlightRouteController.FlightRouteNavigationData
{
    internal class FlightRouteNavigationDataFactory : IFlightRouteNavigationDataFactory
    {
        #region Factory methods

        public IFlightRouteNavigationData CreateFlightRouteNavigationData(IUser user, DateTime departureTime)
        {
            return new FlightRouteNavigationData(user, departureTime);
        }

        #endregion Factory methods
    }
}
