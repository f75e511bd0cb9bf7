// Client proxy of the crew-briefing uploaded-documents service: the standard documents (table with a
// description column) that can be uploaded to a briefing.
namespace SelnoTix.Foundation.ASWebServices.CrewBriefingUploadedDocumentsServiceReference
{
    using System.Data;
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    [ServiceContract(Namespace = "http://selnotix.aswebservices/crewbriefinguploadeddocuments")]
    public interface ICrewBriefingUploadedDocuments
    {
        [OperationContract] DataSet GetStandardDocumentList();
    }

    public class CrewBriefingUploadedDocumentsClient : ClientBase<ICrewBriefingUploadedDocuments>, ICrewBriefingUploadedDocuments
    {
        public CrewBriefingUploadedDocumentsClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public DataSet GetStandardDocumentList() => Channel.GetStandardDocumentList();
    }
}
