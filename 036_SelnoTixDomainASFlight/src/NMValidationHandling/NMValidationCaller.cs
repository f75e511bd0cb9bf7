/*
 * Forwards a flight log to the flight plan validation service, which is fetched from
 * WebServiceFactoryFacade on every call, and returns the service's reply unchanged, with no error
 * handling or result mapping here.
 */
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.Domain.ASFlight.NMValidationHandling.Interfaces;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference;

namespace SelnoTix.Domain.ASFlight.NMValidationHandling
{
    public class NMValidationCaller : INMValidationCaller
    {
        public clsFlightPlanValidationReply CallForValidation(EDTOFlightLog input)
        {
            return WebServiceFactoryFacade.GetFlightPlanValidationService().ValidateViaFlightLog(input);
        }
    }
}
