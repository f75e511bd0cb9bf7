/*
 * Returns the raw MelDataServiceClient rather than a service wrapper. CreateSpecificClient
 * supplies that client type for a given binding and endpoint. GetMelDataDataService casts the base
 * class's CreateWebServiceClient result to that type before it sets credentials.
 */
using System.ServiceModel;
using ASInterfaces.UserInterfaces;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.MelDataServiceReference;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds MelDataServiceClient clients, one per call, carrying the user's name and password
    /// as client credentials.
    /// </summary>
    public class MelDataServiceFactory : WebServiceFactoryBase<IMelDataService>, IWebServiceFactory<IMelDataService>, IMelDataServiceFactory
    {
        public MelDataServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            WebServiceSpecification = webServiceSpecification;
        }

        protected override ClientBase<IMelDataService> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new MelDataServiceClient(binding, endpoint);
        }

        public IMelDataService GetMelDataDataService(IUser user)
        {
            var client = (MelDataServiceClient)CreateWebServiceClient();
            // Credentials are set only when the user exists and both the name and the password are
            // non-empty. A null user, or one with an empty password, gets the client back with its
            // credentials untouched.
            if (user != null && !string.IsNullOrEmpty(user.UserNameString) && !string.IsNullOrEmpty(user.Password))
            {
                client.ClientCredentials.UserName.UserName = user.UserNameString;
                client.ClientCredentials.UserName.Password = user.Password;
            }
            return client;
        }
    }
}
