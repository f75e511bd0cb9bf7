/*
 * Bundles what one calculation needs: a flight specification, a route and a calculation type,
 * fixed in the constructor, plus FLT data and a validation code that can be set afterwards.
 * FLTFileData stays null until something assigns it.
 */
namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling
{
    using Domain.ASFlight.FlightCalculation;
    using Domain.ASFlight.PPSEXECalculationHandling.Interfaces;
    using Domain.ASInterfaces.EntityInterfaces;
    using Domain.ASRoute;
    using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;

    internal class PPSEXECalculationInput : IPPSEXECalculationInput
    {
        public PPSEXECalculationInput(IEFlightSpecification flightSpecification, EFlightRoute flightRoute, EFlightCalculationType calculationType)
        {
            FlightSpecification = flightSpecification;
            FlightRoute = flightRoute;
            CalculationType = calculationType;
            // Starts as NotSet; only the public setter changes it later, so NotSet means no
            // validation result has been recorded.
            InputDataValidationErrorCode = PPSExeCalculationInputDataValidationErrorCode.NotSet;
        }

        public IEFlightSpecification FlightSpecification { get; }
        public EFlightRoute FlightRoute { get; }
        public EFlightCalculationType CalculationType { get; }
        public FLTFile FLTFileData { get; set; }
        public PPSExeCalculationInputDataValidationErrorCode InputDataValidationErrorCode { get; set; }
    }
}
