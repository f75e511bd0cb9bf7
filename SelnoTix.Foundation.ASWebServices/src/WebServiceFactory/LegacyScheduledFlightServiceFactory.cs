/*
 * Hands out Services.LegacyScheduledFlightService wrappers around clients of the
 * ILegacyScheduledFlight contract. CreateSpecificClient supplies the concrete generated client for
 * a given binding and endpoint. GetLegacyScheduledFlightService casts the result of the base
 * class's CreateWebServiceClient to that client type before wrapping it.
 */
using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.LegacyScheduledFlightServiceReference;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds LegacyScheduledFlightClient clients over the BasicHttpBinding that the registered specification describes.
    /// </summary>
    public class LegacyScheduledFlightServiceFactory : WebServiceFactoryBase<ILegacyScheduledFlight>, IWebServiceFactory<ILegacyScheduledFlight>, ILegacyScheduledFlightServiceFactory
    {
        public LegacyScheduledFlightServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            WebServiceSpecification = webServiceSpecification;
        }

        protected override ClientBase<ILegacyScheduledFlight> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new LegacyScheduledFlightClient(binding, endpoint);
        }

        public ILegacyScheduledFlightService GetLegacyScheduledFlightService()
        {
            // Each call builds a new wrapper. The cast throws InvalidCastException if
            // CreateWebServiceClient returns anything other than a LegacyScheduledFlightClient.
            return new Services.LegacyScheduledFlightService((LegacyScheduledFlightClient)CreateWebServiceClient());
        }
    }
}
