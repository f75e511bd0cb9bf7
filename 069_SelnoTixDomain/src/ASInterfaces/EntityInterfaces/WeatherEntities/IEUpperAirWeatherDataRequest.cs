using System;
using System.Collections.Generic;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Pressure;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.WeatherEntities
{
    /// <summary>
    /// Area, time, level and path for a weather lookup. RequestTime is UTC and must match
    /// repository times in UTC.
    /// </summary>
    public interface IEUpperAirWeatherDataRequest
    {
        /// <summary>
        /// ASBoundingBox in geometric coordinates lon/lat
        /// </summary>
        ASBoundingBox BoundingBox { get; set; }
        /// <summary>
        /// Datetime of the request UTC
        /// </summary>
        DateTime RequestTime { get; set; }
        /// <summary>
        /// ASFlightLevel of the request
        /// </summary>
        ASFlightLevel FlightLevel { get; set; }
        /// <summary>
        /// Path of points
        /// </summary>
        IEnumerable<ASPoint> PointList { get; set; }
        /// <summary>
        /// Interpolation mode of the request
        /// </summary>
        IEUpperAirWeatherDataInterpolationMode InterpolationMode { get; set; }
    }
}
