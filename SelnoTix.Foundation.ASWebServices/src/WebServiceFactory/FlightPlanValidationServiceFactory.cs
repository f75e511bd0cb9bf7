using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds FlightPlanValidationAndRouteAssistanceClient clients over the BasicHttpBinding that the registered specification describes.
    /// </summary>
    public class FlightPlanValidationServiceFactory : WebServiceFactoryBase<IFlightPlanValidationAndRouteAssistance>, IWebServiceFactory<IFlightPlanValidationAndRouteAssistance>, IFlightPlanValidationServiceFactory
    {
        public FlightPlanValidationServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            WebServiceSpecification = webServiceSpecification;
        }

        protected override ClientBase<IFlightPlanValidationAndRouteAssistance> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new FlightPlanValidationAndRouteAssistanceClient(binding, endpoint);
        }

        public IFlightPlanValidationAndRouteAssistance GetFlightPlanValidationService()
        {
            return (FlightPlanValidationAndRouteAssistanceClient)CreateWebServiceClient();
        }
    }
}
