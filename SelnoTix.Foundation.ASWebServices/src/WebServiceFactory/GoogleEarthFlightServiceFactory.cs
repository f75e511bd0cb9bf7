/*
 * Hands out GoogleEarthFlight services. The specification from the constructor is kept by the base
 * class, CreateSpecificClient makes a GoogleEarthFlightClient on the binding and endpoint passed
 * in, and GetGoogleEarthFlightService wraps the base's client in a new GoogleEarthFlightService.
 */
using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.GoogleEarthFlightServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds GoogleEarthFlightClient clients over the BasicHttpBinding that the registered specification describes.
    /// </summary>
    public class GoogleEarthFlightServiceFactory : WebServiceFactoryBase<IGoogleEarthFlight>, IWebServiceFactory<IGoogleEarthFlight>, IGoogleEarthFlightServiceFactory
    {
        /// <summary>
        /// A null specification is not rejected here.
        /// </summary>
        public GoogleEarthFlightServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            WebServiceSpecification = webServiceSpecification;
        }

        protected override ClientBase<IGoogleEarthFlight> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new GoogleEarthFlightClient(binding, endpoint);
        }

        public IGoogleEarthFlightService GetGoogleEarthFlightService()
        {
            // A new wrapper is created on each call around the client the base returns.
            return new Services.GoogleEarthFlightService((GoogleEarthFlightClient)CreateWebServiceClient());
        }
    }
}
