/*
 * Hands out Services.RetrieveScheduledFlightService wrappers for the IRetrieveScheduledFlight
 * contract. CreateSpecificClient supplies a RetrieveScheduledFlightClient for a binding and
 * endpoint, and GetRetrieveScheduledFlightService casts CreateWebServiceClient's result to that
 * type and wraps it.
 */
using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.RetrieveScheduledFlightServiceReference;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds RetrieveScheduledFlightClient clients over the BasicHttpBinding that the registered specification describes.
    /// </summary>
    public class RetrieveScheduledFlightServiceFactory : WebServiceFactoryBase<IRetrieveScheduledFlight>, IWebServiceFactory<IRetrieveScheduledFlight>, IRetrieveScheduledFlightServiceFactory
    {
        public RetrieveScheduledFlightServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            // Stored as given. Under the facade's registration it holds the URL taken from the
            // argument or from the RetrieveScheduledFlightServiceEndpointAddress setting, and a
            // 60000 ms timeout.
            WebServiceSpecification = webServiceSpecification;
        }

        protected override ClientBase<IRetrieveScheduledFlight> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new RetrieveScheduledFlightClient(binding, endpoint);
        }

        public IRetrieveScheduledFlightService GetRetrieveScheduledFlightService()
        {
            return new Services.RetrieveScheduledFlightService((RetrieveScheduledFlightClient)CreateWebServiceClient());
        }
    }
}
