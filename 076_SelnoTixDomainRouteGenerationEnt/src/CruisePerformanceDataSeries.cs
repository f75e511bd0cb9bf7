/*
 * Cruise points grouped under the series Weight inherited from PerformanceDataSeries.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class CruisePerformanceDataSeries : PerformanceDataSeries
    {
        public CruisePerformanceDataPoint[] PerformanceDataPoints { get; set; }
    }
}
