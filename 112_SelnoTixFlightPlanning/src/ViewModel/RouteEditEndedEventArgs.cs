/*
 * Carries one flag, set at construction, telling handlers whether a route edit changed the route.
 */
using System;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public class RouteEditEndedEventArgs : EventArgs
    {
        public bool HasRouteChanged { get; }

        public RouteEditEndedEventArgs(bool hasRouteChanged)
        {
            HasRouteChanged = hasRouteChanged;
        }
    }
}
