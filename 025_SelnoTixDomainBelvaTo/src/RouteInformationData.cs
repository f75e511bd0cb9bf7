/*
 * Summarizes a route: names, optimization label, average wind and temperature figures and initial
 * altitude. It also holds climb, cruise and descent speed procedures, a description, and ground,
 * air and great-circle distances.
 */
namespace SelnoTix.Domain.BelvaTo
{
    public struct RouteInformationData
    {
        public string RouteName;
        public string FMsRouteName;
        public string Optimization;
        public WindTypeData AverageWindData;
        /// <summary>
        /// Speed only, unlike AverageWindData, which also carries a direction.
        /// </summary>
        public SpeedTypeData AverageWindComponentData;
        public TemperatureTypeData AverageTemperatureData;
        public TemperatureTypeData AverageISADeviationData;
        public AltitudeTypeData InitialAltitudeData;
        public SpeedProcedureTypeData ClimbProcedureData;
        public SpeedProcedureTypeData CruiseProcedureData;
        public SpeedProcedureTypeData DescentProcedureData;
        public string RouteDescription;
        public DistanceTypeData GroundDistanceData;
        public DistanceTypeData AirDistanceData;
        public DistanceTypeData GreatCircleDistanceData;
    }
}
