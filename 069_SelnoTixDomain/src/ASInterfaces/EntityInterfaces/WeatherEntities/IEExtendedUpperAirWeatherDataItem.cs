using System;
using System.Linq;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.WeatherEntities
{
    /// <summary>
    /// Data structure reflecting extended upper air meteo data for a given space-time-point
    /// </summary>
    public interface IEExtendedUpperAirWeatherDataItem : IEUpperAirWeatherDataItem
    {
        /// <summary>
        /// Wind component wrapper with methods for easy access to actual values
        /// </summary>
        IEWindUnit WindUnit { get; set; }

        /// <summary>
        /// Temperature Kelvin
        /// </summary>
        double Temperature { get; set; }

        /// <summary>
        /// Relative Humidity Percent
        /// </summary>
        double RelHumidity { get; set; }

        /// <summary>
        /// Geopotential height meters
        /// </summary>
        double GpHeight { get; set; }

        /// <summary>
        /// Get icing index float value
        /// Originating from GRIB ICESEV[1046] data atribute
        /// </summary>
        /// <returns>
        /// Field 364 'Hazard Icing Index value' from database (Range 0-9)
        /// </returns>
        double GetIcingIndex();

        /// <summary>
        /// Get cached turbulence value
        /// depends on external calculation completing first, as the value of this date must exist
        /// </summary>
        /// <returns>Calculated index based on temperature, height, wind values</returns>
        double GetTurbulenceIndex();
        /// <summary>
        /// Stores the externally calculated turbulence value. It must be called before
        /// GetTurbulenceIndex, which only returns the cached value.
        /// </summary>
        void SetTurbulenceIndex(double turbulenceIndex);
    }
}
