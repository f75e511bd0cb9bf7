/*
 * Hands out the generate route service as the WCF client itself. The specification goes to the
 * base class, CreateSpecificClient supplies GenerateRouteServiceClient, and
 * GetGenerateRouteService returns the base's client cast to that type.
 */
using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.GenerateRouteServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds GenerateRouteServiceClient clients over the BasicHttpBinding that the registered specification describes.
    /// </summary>
    public class GenerateRouteServiceFactory : WebServiceFactoryBase<IGenerateRouteService>, IWebServiceFactory<IGenerateRouteService>, IGenerateRouteServiceFactory
    {
        public GenerateRouteServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            WebServiceSpecification = webServiceSpecification;
        }

        protected override ClientBase<IGenerateRouteService> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new GenerateRouteServiceClient(binding, endpoint);
        }

        public IGenerateRouteService GetGenerateRouteService()
        {
            // GenerateRouteServiceClient implements IGenerateRouteService, so no wrapper is made,
            // and the caller holds the client and the job of closing it.
            return (GenerateRouteServiceClient)CreateWebServiceClient();
        }
    }
}
