/*
 * For one suitable airport seen from an ETOPS critical position, gathers remaining time,
 * distances, altitudes, fuel figures and cruise procedure. It also holds average wind and
 * temperature values and tracks.
 */
namespace SelnoTix.Domain.BelvaTo
{
    public struct FlightPlanETOPSSummaryCriticalPositionSuitableAirportData
    {
        public AirportIdentificationTypeData AirportData;
        public DurationTypeData RemainingFlightTimeData;
        /// <summary>
        /// Air and ground distance are stored separately, each with its own unit and correction.
        /// </summary>
        public DistanceTypeData RemainingAirDistanceData;
        public DistanceTypeData RemainingGroundDistanceData;
        public AltitudeTypeData AltitudeData;
        public AltitudeTypeData MinimumSafeAltitudeData;
        public WeightTypeData TripFuelData;
        public WeightTypeData FinalReserveData;
        public WeightTypeData IcingConditionFuelData;
        public WeightTypeData CriticalFuelData;
        public SpeedProcedureTypeData CruiseProcedureData;
        public WindTypeData AverageWindData;
        /// <summary>
        /// Speed only, unlike AverageWindData, which also carries a direction.
        /// </summary>
        public SpeedTypeData AverageWindComponentData;
        public TemperatureTypeData AverageTemperatureData;
        public TemperatureTypeData AverageISADeviationData;
        public TracksData TracksData;
        public ExtraElementData Any;
    }
}
