using System;
using SelnoTix.Domain.ASRoute;

namespace SelnoTix.Controller.FlightDataController
{
    /// <summary>
    /// This class is for an event that is passed to the mile detail Viewmodel when changes are made in the Flight Route Item Viewmodel
    /// </summary>

    public class RouteChangedEventArgs : EventArgs
    {
        /// <summary>
        /// Set once in the constructor and read-only afterwards.
        /// </summary>
        private EFlightRoute m_Route;
        private SpecificRouteType m_RouteType;

        /// <summary>
        /// Pairs the changed route with the kind of route it is, so receivers can tell which route
        /// was edited.
        /// </summary>
        public RouteChangedEventArgs(EFlightRoute route, SpecificRouteType routeType)
        {
            this.m_Route = route;
            this.m_RouteType = routeType;
        }
        public EFlightRoute Route
        {
            get
            {
                return this.m_Route;
            }
        }

        public SpecificRouteType RouteType
        {
            get
            {
                return this.m_RouteType;
            }
        }

    }
}
