using SelnoTix.Domain.ServiceInterfaces.Entity;
using System;
using SelnoTix.Domain.ASFlight.Entity.FlightValidation;
using SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference;

namespace SelnoTix.Domain.ASFlight.NMValidationHandling.Interfaces
{
    /// <summary>
    /// One Network Manager validation request and its result, kept for reuse within the shelf life (implemented by NMValidation).
    /// </summary>
    public interface INMValidation
    {
        DateTime BeginTime { get; set; }
        DateTime CompleteTime { get; set; }
        string SanitizedRequestText { get; set; }
        int SanitizedRequestHashCode { get; set; }
        EDTOFlightLog Input { get; }
        EFlightValidationResult Output { get; set; }
    }

    /// <summary>
    /// Sends a flight to the flight-plan validation service (implemented by NMValidationCaller).
    /// </summary>
    public interface INMValidationCaller
    {
        clsFlightPlanValidationReply CallForValidation(EDTOFlightLog input);
    }
}
