/*
 * Names the flight calculator adapter kinds; only one is defined.
 */
namespace SelnoTix.Domain.ASFlight.FlightCalculation
{
    public enum FlightCalculatorAdapterType : int
    {
        PPSFlightCalculatorAdapter
    }
}
