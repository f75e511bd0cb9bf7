namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.WeatherEntities
{
    /// <summary>
    /// Independent switches for each interpolation axis. Each takes effect only when enough data
    /// exists, as the remarks describe.
    /// </summary>
    public interface IEUpperAirWeatherDataInterpolationMode
    {
        /// <summary>
        /// Enables calculating interpolated value in time
        /// </summary>
        /// <remarks>
        /// At least 2 time windows must be loaded for interpolation to occur
        /// </remarks>
        bool TemporalInterpolation { get; set; }

        /// <summary>
        /// Enables calculating interpolated value for flight levels
        /// </summary>
        /// <remarks>
        /// This will automatically work only for constants level types. Only a single
        /// flight level (PressureLevel/Height) can be added in calculation config. Other calculators
        /// will handle usage specifics
        /// </remarks>
        bool FlightLevelInterpolation { get; set; }

        /// <summary>
        /// Enables calculating interpolated value for coordinate positions
        /// </summary>
        /// <remarks>
        /// At least 2 points must be defined for this to apply
        /// </remarks>
        bool Coordinate2DInterpolation { get; set; }

        /// <summary>
        /// Enabled calculating interpolated value between predefined level types:
        /// Tropopause,   Max Wind Level
        /// </summary>
        bool LevelOfMaxWindInterpolation { get; set; }
    }
}
