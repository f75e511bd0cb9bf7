/*
 * A concrete chart document with no members of its own; its type identifies it.
 */
namespace SelnoTix.Domain.BriefingDocument.Entity.RouteSpecificCharts
{
    public class EVerticalCrossSectionChart : ERouteSpecificChartDocument
    {

        public EVerticalCrossSectionChart()
        {
        }
    }
}
