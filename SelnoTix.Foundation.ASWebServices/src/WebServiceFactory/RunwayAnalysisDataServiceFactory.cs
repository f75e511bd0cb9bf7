/*
 * Hands out Services.RunwayAnalysisDataService wrappers for the IRunwayAnalysisData contract.
 * CreateSpecificClient supplies a RunwayAnalysisDataClient for a binding and endpoint, and
 * GetRunwayAnalysisDataService casts CreateWebServiceClient's result to that type and wraps it.
 */
using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.RunwayAnalysisDataServiceReference;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds RunwayAnalysisDataClient clients over the BasicHttpBinding that the registered specification describes.
    /// </summary>
    public class RunwayAnalysisDataServiceFactory : WebServiceFactoryBase<IRunwayAnalysisData>, IWebServiceFactory<IRunwayAnalysisData>, IRunwayAnalysisDataServiceFactory
    {
        public RunwayAnalysisDataServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            WebServiceSpecification = webServiceSpecification;
        }

        protected override ClientBase<IRunwayAnalysisData> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new RunwayAnalysisDataClient(binding, endpoint);
        }

        public IRunwayAnalysisDataService GetRunwayAnalysisDataService()
        {
            // Each call builds a new wrapper. The cast throws InvalidCastException unless
            // CreateWebServiceClient returns a RunwayAnalysisDataClient.
            return new Services.RunwayAnalysisDataService((RunwayAnalysisDataClient)CreateWebServiceClient());
        }
    }
}
