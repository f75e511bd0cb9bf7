using System;
using System.Collections.Generic;

namespace ASInterfaces.ManagerInterfaces
{
    /// <summary>
    /// Props class encapsulating access to upper air weather database
    /// </summary>
    /// <remarks>
    /// Exists for better separation of busines and data objects.
    /// </remarks>
    public interface IMUpperAirWeatherRepository
    {
        /// <summary>
        /// Loaded weather data as raw bytes keyed by load time; the bytes must be decoded by the
        /// user.
        /// </summary>
        Dictionary<DateTime, byte[]> ByteData { get; set; }
    }
}
