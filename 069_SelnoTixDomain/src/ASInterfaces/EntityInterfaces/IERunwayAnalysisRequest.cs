/*
 * Extends the runway analysis base with the jobs to run and request-level weather: temperature in
 * Celsius, pressure, wind direction and wind speed in knots.
 */
using System.Collections.Generic;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Primitives.Angles;
using SelnoTix.Utility.ASUnits.Pressure;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IERunwayAnalysisRequest : IERunwayAnalysisBase
    {
        /// <summary>
        /// Read-only enumerable, so callers cannot add jobs through this interface.
        /// </summary>
        IEnumerable<IERunwayAnalysisJobSpecification> AnalysisJobs { get; }
        double TemperatureInCelcius { get; }
        ASPressure Pressure { get; }
        ASAngle WindDirection { get; }
        double WindSpeedInKnots { get; }
    }
}
