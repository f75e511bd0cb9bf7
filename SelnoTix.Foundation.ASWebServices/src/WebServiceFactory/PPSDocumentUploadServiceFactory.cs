/*
 * Hands out Services.PPSDocumentUploadService wrappers over clients of the IPPSDocumentUpload
 * contract. CreateSpecificClient names the concrete client for a binding and endpoint, and
 * GetPPSDocumentUploadService casts CreateWebServiceClient's result to that type and wraps it.
 */
using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.PPSDocumentUploadServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds PPSDocumentUploadClient clients over the BasicHttpBinding that the registered specification describes.
    /// </summary>
    public class PPSDocumentUploadServiceFactory : WebServiceFactoryBase<IPPSDocumentUpload>, IWebServiceFactory<IPPSDocumentUpload>, IPPSDocumentUploadServiceFactory
    {
        public PPSDocumentUploadServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            // The facade's Register passes the same specification instance, holding its URL and a
            // 60000 ms timeout, to every factory Unity builds for this interface.
            WebServiceSpecification = webServiceSpecification;
        }

        protected override ClientBase<IPPSDocumentUpload> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new PPSDocumentUploadClient(binding, endpoint);
        }

        public IPPSDocumentUploadService GetPPSDocumentUploadService()
        {
            return new Services.PPSDocumentUploadService((PPSDocumentUploadClient)CreateWebServiceClient());
        }
    }
}
