using System;
using System.Data;
using System.Threading.Tasks;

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
    }
}
