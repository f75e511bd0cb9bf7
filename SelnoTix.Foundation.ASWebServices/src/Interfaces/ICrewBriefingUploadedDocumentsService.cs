/*
 * Declares the disposable crew-briefing uploaded-documents client and its factory. It has async
 * reads, mostly DataSets and mostly per user, for documents, standard documents, customer info,
 * tails, flights, aircraft types and airports, along with deletion by document guid.
 */
using System;
using System.Data;
using System.Threading.Tasks;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.Services.CrewBriefingUploadedDocumentsService;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface ICrewBriefingUploadedDocumentsServiceFactory
    {
        ICrewBriefingUploadedDocumentsService GetCrewBriefingUploadedDocumentsService();
    }

    /// <summary>
    /// The crew-briefing uploaded-documents service.
    /// </summary>
    public interface ICrewBriefingUploadedDocumentsService : IDisposable
    {
        Task<DataSet> GetStandardDocumentListAsync();
        Task<DataSet> GetDocumentsAsync(IUser user);
        Task<IUploadedDocumentsCustomerInfo> GetUploadedDocumentsCustomerInfoAsync(IUser user);
        Task<bool> DeleteDocument(IUser user, string documentGuid);
        Task<DataSet> GetAircraftTailsAsync(IUser user);
        Task<DataSet> GetSpecificFlightsAsync(IUser user);
        Task<DataSet> GetFlightsAsync(IUser user);
        Task<DataSet> GetAircraftTypesAsync(IUser user);
        Task<DataSet> GetAirportsAsync(IUser user);
        /// <summary>
        /// A part is a base64 chunk under a document guid. Assembly comes in a blocking form and an
        /// async form, and both take DocumentUploadInfo.
        /// </summary>
        Task<bool> UploadDocumentPartAsync(string documentGuid, string base64Chunk);
        bool AssembleUploadedDocument(DocumentUploadInfo documentUploadInfo);
        Task<bool> UploadStandardDocumentAsync(DocumentUploadInfo documentUploadInfo);
        Task<bool> AssembleUploadedDocumentAsync(DocumentUploadInfo documentUploadInfo);
    }
}
