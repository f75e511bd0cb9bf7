/*
 * Validates a flight plan through the route assistance client, either from a flight plan string
 * under an account name or from an EDTO flight log, and returns the client's reply unchanged.
 */
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    public class FlightPlanValidationService : WebServiceClientOwner<FlightPlanValidationAndRouteAssistanceClient>, IFlightPlanValidationService
    {
        public FlightPlanValidationService(FlightPlanValidationAndRouteAssistanceClient client) : base(client)
        {
        }

        public clsFlightPlanValidationReply ValidateViaFPLString(string accountName, string fpl) => Client.ValidateViaFPLString(accountName, fpl);

        public clsFlightPlanValidationReply ValidateViaFlightLog(EDTOFlightLog flightLog) => Client.ValidateViaFlightLog(flightLog);
    }
}
