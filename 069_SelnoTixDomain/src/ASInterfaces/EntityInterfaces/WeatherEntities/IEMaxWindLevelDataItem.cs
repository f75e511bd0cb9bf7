namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.WeatherEntities
{
    /// <summary>
    /// Data structure reflecting max wind meteo data for a given space-time-point
    /// </summary>
    public interface IEMaxWindLevelDataItem : IEUpperAirWeatherDataItem
    {
        /// <summary>
        /// Wind component wrapper with methods for easy access to actual values
        /// </summary>
        IEWindUnit WindUnit { get; set; }

        /// <summary>
        /// Gets meteo wind level geopotential height
        /// </summary>
        /// <returns>
        /// Max wind level height of type geopotential
        /// </returns>
        double GetGpHeight();
        /// <summary>
        /// Sets meteo wind level geopotential height
        /// </summary>
        /// <param name="heightValue">
        /// Max wind level height of type geopotential
        /// </param>
        void SetGpHeight(double heightValue);
    }
}
