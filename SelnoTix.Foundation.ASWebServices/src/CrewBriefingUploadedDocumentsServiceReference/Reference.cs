// Client proxy of the crew-briefing uploaded-documents service: the standard documents (table with a
// description column) that can be uploaded to a briefing, the account's uploaded documents, its recipients
// and its space, and the upload of a document in Base64 parts that the service then assembles.
namespace SelnoTix.Foundation.ASWebServices.CrewBriefingUploadedDocumentsServiceReference
{
    using System.Data;
    using System.ServiceModel;
    using System.ServiceModel.Channels;
    using SelnoTix.Foundation.ASWebServices.Services.CrewBriefingUploadedDocumentsService;

    /// <summary>
    /// DocumentUploadInfo and UploadedDocumentsCustomerInfo are used directly from the imported
    /// Services namespace rather than as separate proxy copies. Their shape must therefore match on
    /// both ends of the call.
    /// </summary>
    [ServiceContract(Namespace = "http://selnotix.aswebservices/crewbriefinguploadeddocuments")]
    public interface ICrewBriefingUploadedDocuments
    {
        /// <summary>
        /// GetStandardDocumentList takes no credentials, unlike every other listing here.
        /// </summary>
        [OperationContract] DataSet GetStandardDocumentList();
        /// <summary>
        /// These listings return untyped DataSets whose tables callers read by column name. A
        /// column renamed by the service only fails at run time.
        /// </summary>
        [OperationContract] DataSet GetDocuments(string userName, string password);
        [OperationContract] UploadedDocumentsCustomerInfo GetUploadedDocumentsCustomerInfo(string userName, string password);
        /// <summary>
        /// The document is identified by its guid in string form, and the bool result is the
        /// service's answer as to whether the deletion succeeded.
        /// </summary>
        [OperationContract] bool DeleteDocument(string userName, string password, string documentGuid);
        [OperationContract] DataSet GetAircraftTails(string userName, string password);
        [OperationContract] DataSet GetSpecificFlights(string userName, string password);
        [OperationContract] DataSet GetFlights(string userName, string password);
        [OperationContract] DataSet GetAircraftTypes(string userName, string password);
        [OperationContract] DataSet GetAirports(string userName, string password);
        /// <summary>
        /// All parts of one document share its documentGuid, and no index is passed, so parts must
        /// be sent in order. Each call returns a bool that the caller has to check before sending
        /// more or assembling.
        /// </summary>
        [OperationContract] bool UploadDocumentPart(string documentGuid, string base64Chunk);
        /// <summary>
        /// This runs after the last UploadDocumentPart for the same guid. The service then builds
        /// the document from the parts it received.
        /// </summary>
        [OperationContract] bool AssembleUploadedDocument(DocumentUploadInfo documentUploadInfo);
        /// <summary>
        /// Only the DocumentUploadInfo is passed here, with no separate part upload in the
        /// signature.
        /// </summary>
        [OperationContract] bool UploadStandardDocument(DocumentUploadInfo documentUploadInfo);
    }

    public class CrewBriefingUploadedDocumentsClient : ClientBase<ICrewBriefingUploadedDocuments>, ICrewBriefingUploadedDocuments
    {
        /// <summary>
        /// As with the other clients, no configuration is read, and the usual close or abort rules
        /// of ClientBase apply.
        /// </summary>
        public CrewBriefingUploadedDocumentsClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        /// <summary>
        /// Each member forwards its arguments through Channel unchanged.
        /// </summary>
        public DataSet GetStandardDocumentList() => Channel.GetStandardDocumentList();
        public DataSet GetDocuments(string userName, string password) => Channel.GetDocuments(userName, password);
        public UploadedDocumentsCustomerInfo GetUploadedDocumentsCustomerInfo(string userName, string password) => Channel.GetUploadedDocumentsCustomerInfo(userName, password);
        public bool DeleteDocument(string userName, string password, string documentGuid) => Channel.DeleteDocument(userName, password, documentGuid);
        public DataSet GetAircraftTails(string userName, string password) => Channel.GetAircraftTails(userName, password);
        public DataSet GetSpecificFlights(string userName, string password) => Channel.GetSpecificFlights(userName, password);
        public DataSet GetFlights(string userName, string password) => Channel.GetFlights(userName, password);
        public DataSet GetAircraftTypes(string userName, string password) => Channel.GetAircraftTypes(userName, password);
        public DataSet GetAirports(string userName, string password) => Channel.GetAirports(userName, password);
        public bool UploadDocumentPart(string documentGuid, string base64Chunk) => Channel.UploadDocumentPart(documentGuid, base64Chunk);
        public bool AssembleUploadedDocument(DocumentUploadInfo documentUploadInfo) => Channel.AssembleUploadedDocument(documentUploadInfo);
        public bool UploadStandardDocument(DocumentUploadInfo documentUploadInfo) => Channel.UploadStandardDocument(documentUploadInfo);
    }
}
