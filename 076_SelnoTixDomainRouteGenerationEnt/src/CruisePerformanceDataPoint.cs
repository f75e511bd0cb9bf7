/*
 * Pairs the inherited ISAPoint conditions with cruise fuel flow and speed.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class CruisePerformanceDataPoint : PerformanceDataPoint
    {
        public AircraftCruisePerformanceData CruisePerformance { get; set; }
    }
}
