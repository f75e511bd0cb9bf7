using System.Collections.Generic;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.WeatherEntities.Calculators;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IMUpperAirWeatherManager : IGenericManager
    {
        /// <summary>
        /// Props only repositories with preloaded ref to actual ByteData {LoadedAtTime and related byte[]}
        /// </summary>
        /// <returns>
        /// List of IMUpperAirWeatherRepository's
        /// </returns>
        List<IMUpperAirWeatherRepository> GetRepositories();

        /// <summary>
        /// Weather calculators. Check CanCalculate before use, since some calculators depend on
        /// others.
        /// </summary>
        List<IEUpperAirWeatherCalculator> GetCalculators();
    }
}
