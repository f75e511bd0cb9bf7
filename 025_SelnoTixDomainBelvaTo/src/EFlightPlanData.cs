/*
 * Holds one flight plan as plain public fields, grouping its header, flight info, remarks,
 * waypoints, ETOPS summary, alternate routes and airports, plus the main log text with a flag for
 * whether that log is XML and extra elements.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.BelvaTo
{
    public class EFlightPlanData
    {
        public string FlightPlanId;
        public string CancelsId;
        public FlightPlanCategory Category;
        public string LinkedFlightPlan;
        public M633SupplementaryHeaderData M633SupplementaryHeaderData;
        public FlightInfoData FlightInfoData;
        public List<RemarksTypeRemarkData> RemarksDataList;
        public FlightPlanHeaderData FlightPlanHeaderData;
        public WaypointsData WaypointsData;
        public FlightPlanETOPSSummaryData ETOPSSummaryData;
        public List<AlternateRouteData> AlternateRouteDataList;
        public List<AirportData> AirportDataList;
        public bool MainLogAsXml;
        public string MainLogData;
        public ExtraElementData AnyData;
    }
}
