/*
 * Declares the flight-plan validation client and its factory. A plan is checked either as an FPL
 * string under an account name or as an EDTOFlightLog, such as CreateEDTOFlightLog builds.
 */
using System;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface IFlightPlanValidationServiceFactory
    {
        IFlightPlanValidationService GetFlightPlanValidationService();
    }

    /// <summary>The flight-plan validation service (NM/IFPS).</summary>
    public interface IFlightPlanValidationService : IDisposable
    {
        clsFlightPlanValidationReply ValidateViaFPLString(string accountName, string fpl);

        /// <summary>
        /// Returns the same reply type as the string form, so both results are read the same way.
        /// </summary>
        clsFlightPlanValidationReply ValidateViaFlightLog(EDTOFlightLog flightLog);
    }
}
