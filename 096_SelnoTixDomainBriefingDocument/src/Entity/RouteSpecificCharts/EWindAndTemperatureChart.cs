/*
 * An abstract, memberless chart base, so only its three concrete subclasses can be created.
 */
namespace SelnoTix.Domain.BriefingDocument.Entity.RouteSpecificCharts
{
    public abstract class EWindAndTemperatureChart : ERouteSpecificChartDocument
    {

        protected EWindAndTemperatureChart()
        {
        }
    }
}
