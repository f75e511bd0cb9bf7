/*
 * Selects the kind of calculation a flight calculator runs; the trailing aliases reuse earlier
 * values, so Full, STANDARD and Main all equal 0.
 */
namespace SelnoTix.Domain.ASFlight.FlightCalculation
{
    public enum EFlightCalculationType : int
    {
        Main,

        RouteCompareSimple,

        RouteCompareAdvanced,

        PDPBaselineCalculation,

        PDPPointCandidateCalculation,

        Recalculate,

        DispatchCalculation,

        ForceCalculation,
        Full = Main,
        STANDARD = Main,
        Mini_Route = RouteCompareSimple,
        CompareRoute = RouteCompareSimple,
        AutoUploadSchedule = Recalculate,
    }
}
