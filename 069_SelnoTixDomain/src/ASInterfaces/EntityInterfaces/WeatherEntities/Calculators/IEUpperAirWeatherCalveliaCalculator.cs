using System.Collections.Generic;
using ASInterfaces.ManagerInterfaces;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.WeatherEntities.Calculators
{
    /// <summary>
    /// Interface definition for upper air weather data calculator
    /// </summary>
    public interface IEUpperAirWeatherCalveliaCalculator
    {
        /// <summary>
        /// Weather sources the CALVELIA calculation reads; it needs data loaded for the times
        /// requested.
        /// </summary>
        List<IMUpperAirWeatherRepository> Repositories { get; set; }

        /// <summary>
        /// A list of different CALVELIA calculations
        /// </summary>
        /// <remarks>
        /// A simple implementation might calulate single CALVELIA and significant winspeed value for the whole route.
        /// More complex implementations might calculate distance from different calvelia points along the route!
        /// </remarks>
        /// <returns>A list of upper weather impact items holding the CALVELIA values</returns>
        IEnumerable<IEUpperWeatherImpactItem> GetCalveliaList(IEnumerable<IEUpperWeatherImpactItem> requestList, IEUpperAirWeatherDataRequest requestConfig);
    }
}
