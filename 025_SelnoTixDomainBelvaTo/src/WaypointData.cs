/*
 * Full record for one route waypoint: identity, status flags, position, airway and airspace, plus
 * segment weather, speeds, tracks, distances, times, fuel and weight figures, remarks, function
 * tags and extra content. Most measured quantities come as estimated and actual pairs through the
 * BasicTypeData wrappers and WaypointTypeData. Single-value fields such as
 * CalculatedFuelOnBoardData use WeightTypeData directly.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.BelvaTo
{
    public struct WaypointData
    {
        public string WaypointId;
        public string WaypointName;
        public string CountryICAOCode;
        public string WaypointLongName;
        /// <summary>
        /// This sequence id is a string, unlike the nullable int used for ETOPS critical positions.
        /// </summary>
        public string SequenceId;
        /// <summary>
        /// These bools default to false, so an unset waypoint reads as not passed, not
        /// update-requested and not deleted.
        /// </summary>
        public bool Passed;
        public bool UpdateRequested;
        /// <summary>
        /// Non-nullable enum, so an unset value reads as auto, its zero member.
        /// </summary>
        public WaypointTypeCreationMethod CreationMethod;
        public bool Deleted;
        public CoordinateTypeData CoordinatesData;
        public WaypointTypeAirwayData AirwayData;
        public AltitudeBasicTypeData AltitudeData;
        public AltitudeTypeData MinimumSafeAltitudeData;
        public WindTypeData SegmentWindData;
        public WaypointTypeSegmentShearRateData SegmentShearRateData;
        public TemperatureTypeData SegmentTemperatureData;
        public TemperatureTypeData SegmentISADeviationData;
        public AltitudeTypeData TropopauseData;
        public SpeedBasicTypeData TrueAirSpeedData;
        public MachNumberBasicTypeData MachNumberData;
        public SpeedBasicTypeData IndicatedAirSpeedData;
        public SpeedBasicTypeData GroundSpeedData;
        public TracksData TracksData;
        public DistanceTypeData GroundDistanceData;
        public DistanceTypeData RemainingGroundDistance;
        public DistanceTypeData AirDistanceData;
        public DistanceTypeData RemainingAirDistance;
        public DurationBasicTypeData TimeFromPreviousWaypointData;
        public TimeBasicTypeData TimeOverWaypointData;
        public DurationBasicTypeData CumulatedFlightTimeData;
        public DurationBasicTypeData RemainingFlightTimeData;
        /// <summary>
        /// WaypointTypeData wraps an estimated and an actual WeightTypeData.
        /// </summary>
        public WaypointTypeData BurnOffData;
        public WaypointTypeData CumulatedBurnOffData;
        public WeightTypeData CalculatedFuelOnBoardData;
        public WaypointTypeData FuelOnBoardData;
        public WeightTypeData FuelOnBoardDifferenceData;
        public WeightTypeData LeakDetectionData;
        public WaypointTypeData AircraftWeightData;
        public WeightTypeData MinimumFuelOnBoardData;
        public List<RemarksTypeRemarkData> RemarksDataList;
        /// <summary>
        /// A string array, so one waypoint can carry several functions at once.
        /// </summary>
        public string[] Function;
        public WaypointTypeAirspaceData AirspaceData;
        public ExtraElementData Any;
    }
}
