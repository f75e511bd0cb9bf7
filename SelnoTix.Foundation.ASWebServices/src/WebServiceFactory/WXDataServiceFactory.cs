/*
 * Hands out Services.WXDataService wrappers for the IWXData contract. CreateSpecificClient
 * supplies a WXDataClient, and GetWXDataService casts CreateWebServiceClient's result to that type
 * and wraps it.
 */
using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.WXDataServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds WXDataClient clients over the BasicHttpBinding that the registered specification describes.
    /// </summary>
    public class WXDataServiceFactory : WebServiceFactoryBase<IWXData>, IWebServiceFactory<IWXData>, IWXDataServiceFactory
    {
        public WXDataServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            WebServiceSpecification = webServiceSpecification;
        }

        protected override ClientBase<IWXData> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new WXDataClient(binding, endpoint);
        }

        public IWXDataService GetWXDataService()
        {
            // Each call builds a new wrapper. The cast throws InvalidCastException unless
            // CreateWebServiceClient returns a WXDataClient.
            return new Services.WXDataService((WXDataClient)CreateWebServiceClient());
        }
    }
}
