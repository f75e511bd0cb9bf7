using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.EnrouteTerrainAnalysisServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface IEnrouteTerrainAnalysisServiceFactory
    {
        /// <summary>
        /// A client of the en-route terrain analysis service that calls under the given user's credentials.
        /// </summary>
        IEnrouteTerrainAnalysisService GetEnrouteTerrainAnalysisService(IUser user);
    }
}
