/*
 * Climb or descent points grouped under the series Weight inherited from the base.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class ClimbDescendDataSeries : PerformanceDataSeries
    {
        public ClimbDescendDataPoint[] PerformanceDataPoints { get; set; }
    }
}
