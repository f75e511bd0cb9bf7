/*
 * Hands out customer code services by pairing the base factory with CustomerCodeClient. The
 * constructor records the specification, CreateSpecificClient builds the client for the given
 * binding and endpoint, and GetCustomerCodeService wraps the base's client in a new
 * CustomerCodeService.
 */
using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.CustomerCodeServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds CustomerCodeClient clients over the BasicHttpBinding that the registered specification describes.
    /// </summary>
    public class CustomerCodeServiceFactory : WebServiceFactoryBase<ICustomerCode>, IWebServiceFactory<ICustomerCode>, ICustomerCodeServiceFactory
    {
        public CustomerCodeServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            WebServiceSpecification = webServiceSpecification;
        }

        protected override ClientBase<ICustomerCode> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new CustomerCodeClient(binding, endpoint);
        }

        public ICustomerCodeService GetCustomerCodeService()
        {
            // The cast to CustomerCodeClient fails with InvalidCastException if the base returns
            // any other client type.
            return new Services.CustomerCodeService((CustomerCodeClient)CreateWebServiceClient());
        }
    }
}
