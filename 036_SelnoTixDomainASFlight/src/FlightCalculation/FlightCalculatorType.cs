/*
 * Names calculator kinds; PPS, PPSRedirect and BEST are aliases equal to DefaultFlightCalculator
 * (0).
 */
namespace SelnoTix.Domain.ASFlight.FlightCalculation
{
    public enum FlightCalculatorType : int
    {
        DefaultFlightCalculator,
        PPS = DefaultFlightCalculator,
        PPSRedirect = DefaultFlightCalculator,
        BEST = DefaultFlightCalculator,
    }
}
