namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.WeatherEntities
{
    /// <summary>
    /// Data structure reflecting tropopause level meteo data for a given space-time-point
    /// </summary>
    public interface IETropopauseLevelDataItem : IEUpperAirWeatherDataItem
    {
        /// <summary>
        /// Temperature Kelvin
        /// </summary>
        double Temperature { get; set; }

        /// <summary>
        /// Geopotential height meters
        /// </summary>
        double GpHeight { get; set; }
    }
}
