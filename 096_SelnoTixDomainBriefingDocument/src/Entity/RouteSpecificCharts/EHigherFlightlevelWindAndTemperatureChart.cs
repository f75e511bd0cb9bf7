/*
 * A concrete wind-and-temperature chart with no members; only its type tells it apart from the
 * sibling charts.
 */
namespace SelnoTix.Domain.BriefingDocument.Entity.RouteSpecificCharts
{
    public class EHigherFlightlevelWindAndTemperatureChart : EWindAndTemperatureChart
    {

        public EHigherFlightlevelWindAndTemperatureChart()
        {
        }
    }
}
