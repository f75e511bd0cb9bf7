using SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface IFlightPlanValidationServiceFactory
    {
        /// <summary>
        /// A client of the flight-plan validation service.
        /// </summary>
        IFlightPlanValidationAndRouteAssistance GetFlightPlanValidationService();
    }
}
