using System.Linq;
using SelnoTix.Utility.ASUnits.Pressure;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.WeatherEntities
{
    /// <summary>
    /// Describes one weather layer. LevelOrder starts at 0 for the lowest layer and gives the
    /// vertical order.
    /// </summary>
    public interface IEUpperAirWeatherLevel
    {
        /// <summary>
        /// ASFlightLevel
        /// </summary>
        ASFlightLevel FlightLevel { get; set; }
        /// <summary>
        /// Human readable description German language
        /// </summary>
        string Description { get; set; }
        /// <summary>
        /// IsPressureLevel flag
        /// </summary>
        bool IsPressureLevel { get; set; }
        /// <summary>
        /// Geopotential height in meters
        /// </summary>
        double GeopotentialHeight { get; set; }
        /// <summary>
        /// Ordering integer value. Starting from zero for the lowest layer
        /// </summary>
        int LevelOrder { get; set; }
    }
}
