/*
 * Hands out AMEXSY services. The constructor stores the specification in the base class,
 * CreateSpecificClient names AMEXSYClient as the concrete client for the given binding and
 * endpoint, and GetAMEXSYService wraps the client from CreateWebServiceClient in a new
 * AMEXSYService.
 */
using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds AMEXSYClient clients over the BasicHttpBinding that the registered specification describes.
    /// </summary>
    public class AMEXSYServiceFactory : WebServiceFactoryBase<IAMEXSY>, IWebServiceFactory<IAMEXSY>, IAMEXSYServiceFactory
    {
        public AMEXSYServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            WebServiceSpecification = webServiceSpecification;
        }

        protected override ClientBase<IAMEXSY> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new AMEXSYClient(binding, endpoint);
        }

        public IAMEXSYService GetAMEXSYService()
        {
            // The cast holds only while the base returns an AMEXSYClient; any other type throws
            // InvalidCastException.
            return new Services.AMEXSYService((AMEXSYClient)CreateWebServiceClient());
        }
    }
}
