/*
 * Hands out the CFMU route service as a bare WCF client. The constructor passes the specification
 * to the base, CreateSpecificClient names CFMURouteServiceClient as the client type, and
 * GetCFMURouteService returns the base's client cast to that type.
 */
using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.CFMURouteServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds CFMURouteServiceClient clients over the BasicHttpBinding that the registered specification describes.
    /// </summary>
    public class CFMURouteServiceFactory : WebServiceFactoryBase<ICFMURouteService>, IWebServiceFactory<ICFMURouteService>, ICFMURouteServiceFactory
    {
        public CFMURouteServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            WebServiceSpecification = webServiceSpecification;
        }

        protected override ClientBase<ICFMURouteService> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new CFMURouteServiceClient(binding, endpoint);
        }

        public ICFMURouteService GetCFMURouteService()
        {
            // No wrapper object is made: CFMURouteServiceClient itself implements
            // ICFMURouteService, so the caller holds the WCF client and with it the job of closing
            // or aborting it.
            return (CFMURouteServiceClient)CreateWebServiceClient();
        }
    }
}
