/*
 * Holds one settable static controller factory, which is null until assigned.
 */
namespace SelnoTix.Domain.ASRoute.FlightRouteController
{
    public static class FlightRouteControllerFactoryLocator
    {
        public static IFlightRouteControllerFactory ControllerFactory { get; set; }
    }

}
