/*
 * Hands out RiskAssessmentWebService wrappers for the IRiskAssessment contract.
 * CreateSpecificClient supplies a RiskAssessmentClient, and GetRiskAssessmentService casts
 * CreateWebServiceClient's result to that type and wraps it. The parameterless constructor builds
 * the specification itself.
 */
using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.RiskAssessmentServiceReference;
using SelnoTix.Foundation.ASWebServices.Services.RiskAssessmentService;
using Unity;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds RiskAssessmentClient clients. Registered without a specification, it reads the
    /// endpoint from the app setting RiskAssessmentServiceEndpointAddress.
    /// </summary>
    public class RiskAssessmentServiceFactory : WebServiceFactoryBase<IRiskAssessment>, IWebServiceFactory<IRiskAssessment>, IRiskAssessmentServiceFactory
    {
        /// <summary>
        /// Unity uses this constructor when no registration names another. In that case
        /// CreateSpecification(null, ...) throws an Exception reading "The URL for the
        /// RiskAssessment Service is missing" if the setting is absent or empty.
        /// </summary>
        [InjectionConstructor]
        public RiskAssessmentServiceFactory() : this(WebServiceFactoryFacade.CreateSpecification(null, "RiskAssessmentServiceEndpointAddress", "RiskAssessment"))
        {
        }

        public RiskAssessmentServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            WebServiceSpecification = webServiceSpecification;
        }

        protected override ClientBase<IRiskAssessment> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new RiskAssessmentClient(binding, endpoint);
        }

        public IRiskAssessmentService GetRiskAssessmentService()
        {
            return new RiskAssessmentWebService((RiskAssessmentClient)CreateWebServiceClient());
        }
    }
}
