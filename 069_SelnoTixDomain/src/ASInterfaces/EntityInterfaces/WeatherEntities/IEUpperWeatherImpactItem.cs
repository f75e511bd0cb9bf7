namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.WeatherEntities
{
    using SelnoTix.Utility.ASUnits.Length;

    /// <summary>
    /// Input and output record for one route segment. The CALVELIA calculator fills Calvelia, WindComponent
    /// and GroundSpeed from the two cubes and the TAS. Speeds are whole knots.
    /// </summary>
    public interface IEUpperWeatherImpactItem
    {
        /// <summary>
        /// Start location/time/level
        /// </summary>
        IESpaceTimePoint StartCube { get; set; }
        /// <summary>
        /// End location/time/level
        /// </summary>
        IESpaceTimePoint EndCube { get; set; }
        /// <summary>
        /// Aircraft's TAS [kn]
        /// </summary>
        int TrueAirSpeed { get; set; }
        /// <summary>
        /// Resulting Calvelia value
        /// </summary>
        ASLength Calvelia { get; set; }
        /// <summary>
        /// Ground distance between start and end cubes
        /// </summary>
        ASLength GroundDistance { get; set; }
        /// <summary>
        /// Start point data Weather data item
        /// </summary>
        IEUpperAirWeatherDataItem StartWeatherDataItem { get ; set; }
        /// <summary>
        /// End point data  Weather data item
        /// </summary>
        IEUpperAirWeatherDataItem EndWeatherDataItem { get; set; }
        /// <summary>
        /// calculated TAS component value
        /// </summary>
        int WindComponent { get; set; }
        /// <summary>
        /// groundspeed value [kn]
        /// </summary>
        int GroundSpeed { get; set; }
        /// <summary>
        /// course as direction [deg]
        /// </summary>
        double Course { get; set; }
    }
}
