/*
 * Lists a user's uploaded documents and uploads single-flight documents through the document
 * upload client.
 */
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.PPSDocumentUploadServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    public class PPSDocumentUploadService : WebServiceClientOwner<PPSDocumentUploadClient>, IPPSDocumentUploadService
    {
        public PPSDocumentUploadService(PPSDocumentUploadClient client) : base(client)
        {
        }

        /// <summary>
        /// Takes the name and password directly, while the upload methods below read them from an
        /// IUser, which must not be null.
        /// </summary>
        public Document[] GetUploadedDocuments(string userName, string password) => Client.GetUploadedDocuments(userName, password);
        /// <summary>
        /// Returns the client's bool as is; the three upload methods differ only in which client
        /// operation receives the same request.
        /// </summary>
        public bool UploadDocumentToFlight(IUser user, SingleFlightDocumentRequest request) => Client.UploadDocumentToFlight(user.UserNameString, user.Password, request);
        public bool UploadLoadSheetDocument(IUser user, SingleFlightDocumentRequest request) => Client.UploadLoadSheetDocument(user.UserNameString, user.Password, request);
        public bool UploadSingleEngineOpsDocument(IUser user, SingleFlightDocumentRequest request) => Client.UploadSingleEngineOpsDocument(user.UserNameString, user.Password, request);
    }
}
