using System.Data;
using System.Threading.Tasks;
using SelnoTix.Foundation.ASWebServices.CrewBriefingUploadedDocumentsServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    public class CrewBriefingUploadedDocumentsService : WebServiceClientOwner<CrewBriefingUploadedDocumentsClient>, ICrewBriefingUploadedDocumentsService
    {
        public CrewBriefingUploadedDocumentsService(CrewBriefingUploadedDocumentsClient client) : base(client)
        {
        }

        public Task<DataSet> GetStandardDocumentListAsync() => Task.Run(() => Client.GetStandardDocumentList());
    }
}
