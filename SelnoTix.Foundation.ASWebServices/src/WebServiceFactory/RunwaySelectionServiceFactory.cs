/*
 * Two factories share one client type. RunwaySelectionServiceFactory wraps the
 * RunwaySelectionClient that CreateWebServiceClient returns in Services.RunwaySelectionService.
 * RunwayRetrievalServiceFactory inherits the constructor and CreateSpecificClient, and returns
 * that same service class typed as IRunwayRetrievalService.
 */
using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.RunwaySelectionServiceReference;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds RunwaySelectionClient clients over the BasicHttpBinding that the registered specification describes.
    /// </summary>
    public class RunwaySelectionServiceFactory : WebServiceFactoryBase<IRunwaySelection>, IWebServiceFactory<IRunwaySelection>, IRunwaySelectionServiceFactory
    {
        public RunwaySelectionServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            WebServiceSpecification = webServiceSpecification;
        }

        protected override ClientBase<IRunwaySelection> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new RunwaySelectionClient(binding, endpoint);
        }

        public IRunwaySelectionService GetRunwaySelectionService()
        {
            // Each call builds a new wrapper. The cast throws InvalidCastException unless
            // CreateWebServiceClient returns a RunwaySelectionClient.
            return new Services.RunwaySelectionService((RunwaySelectionClient)CreateWebServiceClient());
        }
    }

    /// <summary>
    /// The runway retrieval service is the runway selection service's list of every runway, at
    /// the same endpoint.
    /// </summary>
    public class RunwayRetrievalServiceFactory : RunwaySelectionServiceFactory, IRunwayRetrievalServiceFactory
    {
        public RunwayRetrievalServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification) : base(webServiceSpecification)
        {
        }

        public IRunwayRetrievalService GetRunwayRetrievalService()
        {
            // For this line to compile, Services.RunwaySelectionService must implement
            // IRunwayRetrievalService, so one service class answers both interfaces.
            return new Services.RunwaySelectionService((RunwaySelectionClient)CreateWebServiceClient());
        }
    }
}
