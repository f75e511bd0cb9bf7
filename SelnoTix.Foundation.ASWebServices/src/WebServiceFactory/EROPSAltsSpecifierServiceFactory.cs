/*
 * Hands out EROPSAltsSpecifier services. The constructor hands the specification to the base
 * class, CreateSpecificClient builds an EROPSAltsSpecifierClient on the binding and endpoint it
 * receives, and GetEROPSAltsSpecifierService wraps the base's client in a new
 * EROPSAltsSpecifierService.
 */
using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.EROPSAltsSpecifierServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds EROPSAltsSpecifierClient clients over the BasicHttpBinding that the registered specification describes.
    /// </summary>
    public class EROPSAltsSpecifierServiceFactory : WebServiceFactoryBase<IEROPSAltsSpecifier>, IWebServiceFactory<IEROPSAltsSpecifier>, IEROPSAltsSpecifierServiceFactory
    {
        /// <summary>
        /// The specification is the only state this factory sets, and it is stored in the base
        /// without checks.
        /// </summary>
        public EROPSAltsSpecifierServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            WebServiceSpecification = webServiceSpecification;
        }

        protected override ClientBase<IEROPSAltsSpecifier> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new EROPSAltsSpecifierClient(binding, endpoint);
        }

        public IEROPSAltsSpecifierService GetEROPSAltsSpecifierService()
        {
            // Each call makes a new wrapper; the client inside comes from CreateWebServiceClient.
            return new Services.EROPSAltsSpecifierService((EROPSAltsSpecifierClient)CreateWebServiceClient());
        }
    }
}
