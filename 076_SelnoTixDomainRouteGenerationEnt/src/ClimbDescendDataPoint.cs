/*
 * Pairs the inherited ISAPoint conditions with one set of climb or descent data.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class ClimbDescendDataPoint : PerformanceDataPoint
    {
        public ClimbDescendData ClimbDescendPerformance { get; set; }
    }
}
