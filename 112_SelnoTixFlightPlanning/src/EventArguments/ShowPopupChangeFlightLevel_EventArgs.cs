/*
 * Event data that hands a route view model together with a route entity to its handler.
 */
using System;
using SelnoTix.Domain.ASRoute;
using SelnoTix.FlightPlanning.ViewModel;

namespace SelnoTix.FlightPlanning.EventArguments
{
    public class ShowPopupChangeFlightLevel_EventArgs : EventArgs
    {
        public SpecificRouteTypeModel RouteViewModel { get; set; }
        public EFlightRoute Route { get; set; }
    }
}
