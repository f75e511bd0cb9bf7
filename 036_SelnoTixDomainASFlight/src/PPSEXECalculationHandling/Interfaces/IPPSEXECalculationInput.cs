using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;

namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.Interfaces
{
    /// <summary>
    /// What a PPS calculation is asked for: the flight, its route, the calculation type and the FLT data built from them.
    /// </summary>
    public interface IPPSEXECalculationInput
    {
        IEFlightSpecification FlightSpecification { get; }
        EFlightRoute FlightRoute { get; }
        EFlightCalculationType CalculationType { get; }
        FLTFile FLTFileData { get; set; }
        PPSExeCalculationInputDataValidationErrorCode InputDataValidationErrorCode { get; set; }
    }
}
