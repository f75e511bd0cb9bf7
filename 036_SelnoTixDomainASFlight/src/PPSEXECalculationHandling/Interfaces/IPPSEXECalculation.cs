using System;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;

namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.Interfaces
{
    /// <summary>
    /// One queued PPS calculation request: its input, the function that calculates it, the callback,
    /// its timing and the decision the performer took (implemented by PPSEXECalculation).
    /// </summary>
    public interface IPPSEXECalculation
    {
        Guid UniqueGuid { get; }
        Func<IEFlightSpecification, EFlightRoute, EFlightCalculationType, IFlightLog> CalculationFunction { get; }
        Action<IPPSEXECalculation> CallbackAction { get; }
        IPPSEXECalculationInput Input { get; }
        IPPSEXECalculationOutput Output { get; }
        DateTime CreationTime { get; }
        DateTime BeginTime { get; set; }
        DateTime CompleteTime { get; set; }
        string SanitizedFLTFileText { get; set; }
        int SanitizedFLTHashCode { get; set; }
        Guid CreatorModuleGuid { get; }
        EPPSEXECalculationDecision CalculationDecision { get; set; }
        Exception Exception { get; set; }
    }
}
