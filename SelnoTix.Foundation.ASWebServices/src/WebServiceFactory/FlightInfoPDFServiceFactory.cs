/*
 * Hands out flight info PDF services. The specification given to the constructor is kept by the
 * base class, CreateSpecificClient instantiates FlightInfoPDFClient for the binding and endpoint
 * it receives, and GetFlightInfoPDFService wraps the base's client in a new FlightInfoPDFService.
 */
using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.FlightInfoPDFServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds FlightInfoPDFClient clients over the BasicHttpBinding that the registered specification describes.
    /// </summary>
    public class FlightInfoPDFServiceFactory : WebServiceFactoryBase<IFlightInfoPDF>, IWebServiceFactory<IFlightInfoPDF>, IFlightInfoPDFServiceFactory
    {
        public FlightInfoPDFServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            WebServiceSpecification = webServiceSpecification;
        }

        protected override ClientBase<IFlightInfoPDF> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            // The binding and endpoint are used as received; only the client class is fixed here.
            return new FlightInfoPDFClient(binding, endpoint);
        }

        public IFlightInfoPDFService GetFlightInfoPDFService()
        {
            // Each call creates a new FlightInfoPDFService.
            return new Services.FlightInfoPDFService((FlightInfoPDFClient)CreateWebServiceClient());
        }
    }
}
