/*
 * Declares the PPS document upload client and its factory. Listing takes a raw user name and
 * password. The three single-flight uploads (general, load sheet and single-engine operations)
 * take an IUser and the same request type, and each reports success as a bool.
 */
using System;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.PPSDocumentUploadServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface IPPSDocumentUploadServiceFactory
    {
        IPPSDocumentUploadService GetPPSDocumentUploadService();
    }

    /// <summary>
    /// The PPS document upload service; uploads are made with the given user's credentials.
    /// </summary>
    public interface IPPSDocumentUploadService : IDisposable
    {
        Document[] GetUploadedDocuments(string userName, string password);
        bool UploadDocumentToFlight(IUser user, SingleFlightDocumentRequest request);
        bool UploadLoadSheetDocument(IUser user, SingleFlightDocumentRequest request);
        bool UploadSingleEngineOpsDocument(IUser user, SingleFlightDocumentRequest request);
    }
}
