namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.WeatherEntities
{
    /// <summary>
    /// Data structure reflecting simple meteo data for a given space-time-point
    /// </summary>
    public interface IEBasicUpperAirWeatherDataItem : IEUpperAirWeatherDataItem
    {
        /// <summary>
        /// Wind component wrapper with methods for easy access to actual values
        /// </summary>
        IEWindUnit WindUnit { get; set; }

        /// <summary>
        /// Temperature Kelvin
        /// </summary>
        double Temperature { get; set; }

    }
}
