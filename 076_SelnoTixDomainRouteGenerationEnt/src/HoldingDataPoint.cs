/*
 * Pairs the inherited ISAPoint conditions with holding fuel flow.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class HoldingDataPoint : PerformanceDataPoint
    {
        public HoldingData HoldingPerformance { get; set; }
    }
}
