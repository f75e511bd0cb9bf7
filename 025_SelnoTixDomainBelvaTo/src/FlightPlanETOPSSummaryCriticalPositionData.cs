/*
 * One ETOPS critical position: a nullable sequence id, its type and name, coordinates and critical
 * time. It also holds fuel on board, a flight condition and the airports listed as suitable from
 * there.
 */
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.BelvaTo
{
    public struct FlightPlanETOPSSummaryCriticalPositionData
    {
        public Nullable<int> SequenceId;
        public string CriticalPositionType;
        public string PositionName;
        public CoordinateTypeData CoordinateData;
        public DurationTypeData CriticalTimeData;
        public WeightTypeData FuelOnBoardData;
        /// <summary>
        /// Nullable, so a position can be recorded with no condition set.
        /// </summary>
        public Nullable<FlightConditionsType> Condition;
        public List<FlightPlanETOPSSummaryCriticalPositionSuitableAirportData> SuitableAirportDataList;
        public ExtraElementData Any;
    }
}
