/*
 * Hands out border intersection services. The specification given to the constructor goes to the
 * base class, the CreateSpecificClient override supplies BorderIntersectionClient as the concrete
 * client, and GetBorderIntersectionService wraps the client the base creates in a
 * BorderIntersectionService.
 */
using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.BorderIntersectionServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds BorderIntersectionClient clients over the BasicHttpBinding that the registered specification describes.
    /// </summary>
    public class BorderIntersectionServiceFactory : WebServiceFactoryBase<IBorderIntersection>, IWebServiceFactory<IBorderIntersection>, IBorderIntersectionServiceFactory
    {
        public BorderIntersectionServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            // Stored without a null check; the base class holds it.
            WebServiceSpecification = webServiceSpecification;
        }

        protected override ClientBase<IBorderIntersection> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new BorderIntersectionClient(binding, endpoint);
        }

        public IBorderIntersectionService GetBorderIntersectionService()
        {
            // Each call makes a new wrapper around whatever client the base returns.
            return new Services.BorderIntersectionService((BorderIntersectionClient)CreateWebServiceClient());
        }
    }
}
