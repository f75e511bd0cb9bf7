namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.WeatherEntities
{
    /// <summary>
    /// Base interface for meteo data
    /// </summary>
    public interface IEUpperAirWeatherDataItem
    {
        /// <summary>
        /// Contains data space space and position type info
        /// </summary>
        IESpaceTimePoint Cube { get; set; }
    }
}
