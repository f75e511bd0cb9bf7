/*
 * Hands out the crew briefing uploaded documents service. The constructor keeps the specification
 * in the base, CreateSpecificClient supplies CrewBriefingUploadedDocumentsClient, and
 * GetCrewBriefingUploadedDocumentsService wraps the base's client in a new
 * CrewBriefingUploadedDocumentsWebService.
 */
using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.CrewBriefingUploadedDocumentsServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds CrewBriefingUploadedDocumentsClient clients over the BasicHttpBinding that the registered specification describes.
    /// </summary>
    public class CrewBriefingUploadedDocumentsServiceFactory : WebServiceFactoryBase<ICrewBriefingUploadedDocuments>, IWebServiceFactory<ICrewBriefingUploadedDocuments>, ICrewBriefingUploadedDocumentsServiceFactory
    {
        public CrewBriefingUploadedDocumentsServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            // A null specification is accepted and stored as it is.
            WebServiceSpecification = webServiceSpecification;
        }

        protected override ClientBase<ICrewBriefingUploadedDocuments> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new CrewBriefingUploadedDocumentsClient(binding, endpoint);
        }

        public ICrewBriefingUploadedDocumentsService GetCrewBriefingUploadedDocumentsService()
        {
            // The wrapper is CrewBriefingUploadedDocumentsWebService in the
            // Services.CrewBriefingUploadedDocumentsService namespace; the cast needs the base to
            // return a CrewBriefingUploadedDocumentsClient, or it throws InvalidCastException.
            return new Services.CrewBriefingUploadedDocumentsService.CrewBriefingUploadedDocumentsWebService((CrewBriefingUploadedDocumentsClient)CreateWebServiceClient());
        }
    }
}
