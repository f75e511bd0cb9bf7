/*
 * A concrete base for chart documents that inherits the payload, format and metadata.
 */
namespace SelnoTix.Domain.BriefingDocument.Entity.RouteSpecificCharts
{
    public class ERouteSpecificChartDocument : EBriefingDocument
    {

        public ERouteSpecificChartDocument() : base()
        {
        }

    }
}
