/*
 * Hands out Services.PPSToCrewBriefingService wrappers over clients of the IPPSToCrewBriefing
 * contract. CreateSpecificClient names the concrete client for a binding and endpoint, and
 * GetPPSToCrewBriefingService casts CreateWebServiceClient's result to that type and wraps it.
 */
using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.PPSToCrewBriefingServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds PPSToCrewBriefingClient clients over the BasicHttpBinding that the registered specification describes.
    /// </summary>
    public class PPSToCrewBriefingServiceFactory : WebServiceFactoryBase<IPPSToCrewBriefing>, IWebServiceFactory<IPPSToCrewBriefing>, IPPSToCrewBriefingServiceFactory
    {
        public PPSToCrewBriefingServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            WebServiceSpecification = webServiceSpecification;
        }

        protected override ClientBase<IPPSToCrewBriefing> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new PPSToCrewBriefingClient(binding, endpoint);
        }

        public IPPSToCrewBriefingService GetPPSToCrewBriefingService()
        {
            // Builds a fresh wrapper on each call. If CreateWebServiceClient returns something
            // other than a PPSToCrewBriefingClient, the cast throws InvalidCastException.
            return new Services.PPSToCrewBriefingService((PPSToCrewBriefingClient)CreateWebServiceClient());
        }
    }
}
