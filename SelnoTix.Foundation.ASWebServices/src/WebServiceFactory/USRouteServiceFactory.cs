/*
 * Hands out Services.USRouteService wrappers for the IUSRoute contract, passing the caller's user
 * into the wrapper alongside the client. CreateSpecificClient supplies a USRouteClient, and
 * GetUSRouteService casts CreateWebServiceClient's result to that type.
 */
using System.ServiceModel;
using ASInterfaces.UserInterfaces;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.USRouteServiceReference;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds USRouteClient clients over the BasicHttpBinding that the registered specification describes.
    /// </summary>
    public class USRouteServiceFactory : WebServiceFactoryBase<IUSRoute>, IWebServiceFactory<IUSRoute>, IUSRouteServiceFactory
    {
        public USRouteServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            WebServiceSpecification = webServiceSpecification;
        }

        protected override ClientBase<IUSRoute> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new USRouteClient(binding, endpoint);
        }

        public IUSRouteService GetUSRouteService(IUser user)
        {
            // The user is handed on as given, null included. Unlike MelDataServiceFactory, this
            // factory neither checks the user nor sets client credentials.
            return new Services.USRouteService((USRouteClient)CreateWebServiceClient(), user);
        }
    }
}
