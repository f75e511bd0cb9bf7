using SelnoTix.Controller.FlightDataController;

namespace SelnoTix.Controller.RouteDataController
{
    /// <summary>
    /// The route data controller's RouteChanged: the leg's route changed in the flight data controller.
    /// </summary>
    public delegate void RouteChangedHandler(object sender, RouteChangedEventArgs args);
}
