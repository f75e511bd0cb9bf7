using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.Interfaces
{
    /// <summary>
    /// Checks the input of a PPS calculation before it is run (implemented by PPSExeCalculationInputDataValidator).
    /// </summary>
    public interface ICalculationInputDataValidator
    {
        ICalculationInputDataValidationResult ValidatePPSExeCalculationInput(IEFlightSpecification flightSpecification, EFlightRoute flightRoute, EFlightCalculationType calculationType, ASMass landingMass);
    }

    /// <summary>
    /// Outcome of the input check.
    /// </summary>
    public interface ICalculationInputDataValidationResult
    {
        bool IsValid { get; set; }
        string ValidationError { get; set; }
        PPSExeCalculationInputDataValidationErrorCode ValidationErrorCode { get; set; }
    }
}
