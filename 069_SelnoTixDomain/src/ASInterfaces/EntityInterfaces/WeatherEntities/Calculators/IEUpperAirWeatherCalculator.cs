using System.Collections.Generic;
using ASInterfaces.ManagerInterfaces;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.WeatherEntities.Calculators
{
    /// <summary>
    /// Interface definition for upper air weather data calculator
    /// </summary>
    public interface IEUpperAirWeatherCalculator
    {
        /// <summary>
        /// Weather sources this calculator reads from.
        /// </summary>
        List<IMUpperAirWeatherRepository> Repositories { get; set; }
        /// <summary>
        /// Flag indicating that this calculator does not depend on other calculators
        /// </summary>
        bool CanCalculate { get; set; }
    }
}
