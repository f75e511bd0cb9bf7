/*
 * Holding profile as an array of holding data series, each carrying its own Weight.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class DiscreteHoldingProfile : HoldingProfile
    {
        public HoldingDataSeries[] HoldingPerformanceDataSet { get; set; }
    }
}
