/*
 * Hands out Services.RSChartsService wrappers for the IRSCharts contract. CreateSpecificClient
 * supplies an RSChartsClient for a binding and endpoint, and GetRSChartsService casts
 * CreateWebServiceClient's result to that type and wraps it.
 */
using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.RSChartsServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds RSChartsClient clients over the BasicHttpBinding that the registered specification describes.
    /// </summary>
    public class RSChartsServiceFactory : WebServiceFactoryBase<IRSCharts>, IWebServiceFactory<IRSCharts>, IRSChartsServiceFactory
    {
        public RSChartsServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            WebServiceSpecification = webServiceSpecification;
        }

        /// <summary>
        /// The declared return type is ClientBase of the contract, so the concrete RSChartsClient
        /// type is recovered only by the cast in GetRSChartsService.
        /// </summary>
        protected override ClientBase<IRSCharts> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new RSChartsClient(binding, endpoint);
        }

        public IRSChartsService GetRSChartsService()
        {
            return new Services.RSChartsService((RSChartsClient)CreateWebServiceClient());
        }
    }
}
