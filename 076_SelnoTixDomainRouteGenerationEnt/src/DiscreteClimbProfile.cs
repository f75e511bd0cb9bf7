/*
 * Climb profile as an array of data series, each carrying its own Weight.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class DiscreteClimbProfile : ClimbProfile
    {
        public ClimbDescendDataSeries[] ClimbPerformanceDataSet { get; set; }
    }
}
