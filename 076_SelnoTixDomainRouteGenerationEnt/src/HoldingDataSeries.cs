/*
 * Holding points grouped under the series Weight inherited from the base.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class HoldingDataSeries : PerformanceDataSeries
    {
        public HoldingDataPoint[] PerformanceDataPoints { get; set; }
    }
}
