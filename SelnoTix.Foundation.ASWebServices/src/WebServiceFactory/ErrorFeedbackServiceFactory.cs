/*
 * Hands out error feedback services. The base class keeps the specification from the constructor,
 * CreateSpecificClient instantiates ErrorFeedbackClient on the binding and endpoint passed to it,
 * and GetErrorFeedbackService wraps the base's client in a new ErrorFeedbackService.
 */
using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.ErrorFeedbackServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds ErrorFeedbackClient clients over the BasicHttpBinding that the registered specification describes.
    /// </summary>
    public class ErrorFeedbackServiceFactory : WebServiceFactoryBase<IErrorFeedback>, IWebServiceFactory<IErrorFeedback>, IErrorFeedbackServiceFactory
    {
        public ErrorFeedbackServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            WebServiceSpecification = webServiceSpecification;
        }

        protected override ClientBase<IErrorFeedback> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new ErrorFeedbackClient(binding, endpoint);
        }

        public IErrorFeedbackService GetErrorFeedbackService()
        {
            // The wrapper gets the client as its only argument; no user is passed here.
            return new Services.ErrorFeedbackService((ErrorFeedbackClient)CreateWebServiceClient());
        }
    }
}
