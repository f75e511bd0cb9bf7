/*
 * Descent profile as an array of climb/descent data series, each carrying its own Weight.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class DiscreteDescendProfile : DescendProfile
    {
        public ClimbDescendDataSeries[] DescendPerformanceDataSet { get; set; }
    }
}
