/*
 * Hands out Services.ScheduledFlightService wrappers for the IScheduledFlight contract.
 * CreateSpecificClient supplies a ScheduledFlightClient for a binding and endpoint, and
 * GetScheduledFlightService casts CreateWebServiceClient's result to that type and wraps it.
 */
using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.ScheduledFlightServiceReference;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds ScheduledFlightClient clients over the BasicHttpBinding that the registered specification describes.
    /// </summary>
    public class ScheduledFlightServiceFactory : WebServiceFactoryBase<IScheduledFlight>, IWebServiceFactory<IScheduledFlight>, IScheduledFlightServiceFactory
    {
        public ScheduledFlightServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            WebServiceSpecification = webServiceSpecification;
        }

        protected override ClientBase<IScheduledFlight> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new ScheduledFlightClient(binding, endpoint);
        }

        public IScheduledFlightService GetScheduledFlightService()
        {
            // Each call builds a new wrapper. The cast throws InvalidCastException unless
            // CreateWebServiceClient returns a ScheduledFlightClient.
            return new Services.ScheduledFlightService((ScheduledFlightClient)CreateWebServiceClient());
        }
    }
}
