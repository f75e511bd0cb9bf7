/*
 * Builds a route controller for one trip. Each call creates a new route factory and a new
 * navigation-data factory, gets navigation data for the user and departure time, and hands that
 * data, the route factory and both airports to a new controller.
 */
using System;

namespace SelnoTix.Domain.ASRoute.FlightRouteController
{
    public class FlightRouteControllerFactory : IFlightRouteControllerFactory
    {
        #region IFlightRouteControllerFactory Members

        public IFlightRouteController CreateFlightRouteController(global::ASInterfaces.UserInterfaces.IUser user, DateTime departureTime, SelnoTix.NavigationDatabase.Interfaces.IAirport departureAirport, SelnoTix.NavigationDatabase.Interfaces.IAirport destinationAirport)
        {
            FlightRouteFactory.IFlightRouteFactory flightRouteFactory = new FlightRouteFactory.FlightRouteFactory();
            FlightRouteNavigationData.IFlightRouteNavigationDataFactory routeNavigationDataFactory = new FlightRouteNavigationData.FlightRouteNavigationDataFactory();
            // Navigation data is keyed only on the user and departure time; the airports go
            // separately to the controller.
            var flightRouteNavigationData = routeNavigationDataFactory.CreateFlightRouteNavigationData(user, departureTime);
            var flightRouteController = new FlightRouteController(flightRouteNavigationData, flightRouteFactory, departureAirport, destinationAirport);
            return flightRouteController;
        }

        #endregion
    }
}
