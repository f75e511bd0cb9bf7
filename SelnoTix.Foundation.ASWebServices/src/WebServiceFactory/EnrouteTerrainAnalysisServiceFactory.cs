/*
 * Hands out enroute terrain analysis clients that carry a user's credentials. The specification
 * goes to the base, CreateSpecificClient supplies EnrouteTerrainAnalysisServiceClient, and
 * GetEnrouteTerrainAnalysisService copies the user's name and password into the client's
 * ClientCredentials and returns the client itself rather than a wrapper.
 */
using System.ServiceModel;
using ASInterfaces.UserInterfaces;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.EnrouteTerrainAnalysisServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds EnrouteTerrainAnalysisServiceClient clients, one per call, carrying the user's name
    /// and password as client credentials.
    /// </summary>
    public class EnrouteTerrainAnalysisServiceFactory : WebServiceFactoryBase<IEnrouteTerrainAnalysisService>, IWebServiceFactory<IEnrouteTerrainAnalysisService>, IEnrouteTerrainAnalysisServiceFactory
    {
        public EnrouteTerrainAnalysisServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            WebServiceSpecification = webServiceSpecification;
        }

        protected override ClientBase<IEnrouteTerrainAnalysisService> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new EnrouteTerrainAnalysisServiceClient(binding, endpoint);
        }

        public IEnrouteTerrainAnalysisService GetEnrouteTerrainAnalysisService(IUser user)
        {
            var client = (EnrouteTerrainAnalysisServiceClient)CreateWebServiceClient();
            // Credentials are set only for a non-null user whose name and password are both
            // non-empty; otherwise this method adds no user name credentials to the client.
            if (user != null && !string.IsNullOrEmpty(user.UserNameString) && !string.IsNullOrEmpty(user.Password))
            {
                // These are set right after creation and before any call, because WCF makes client
                // credentials read-only once the client opens.
                client.ClientCredentials.UserName.UserName = user.UserNameString;
                client.ClientCredentials.UserName.Password = user.Password;
            }
            return client;
        }
    }
}
