/*
 * ETOPS summary with border and rule times as strings, the list of critical positions, the
 * adequate airports and extra element content.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.BelvaTo
{
    public struct FlightPlanETOPSSummaryData
    {
        public string BorderTime;
        public string RuleTime;
        public List<FlightPlanETOPSSummaryCriticalPositionData> CriticalPositionsDataList;
        public List<AirportIdentificationTypeData> AdequateAirportsDataList;
        public ExtraElementData Any;
    }
}
