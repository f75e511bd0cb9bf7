// Client proxy of the PPS document upload service: PDFs attached to a flight (by its Gufi) and the list of an
// account's uploaded documents.
namespace SelnoTix.Foundation.ASWebServices.PPSDocumentUploadServiceReference
{
    using System;
    using System.Runtime.Serialization;
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    /// <summary>
    /// One entry of the list that GetUploadedDocuments returns.
    /// </summary>
    [DataContract(Namespace = "http://selnotix.aswebservices/ppsdocumentupload")]
    public class Document
    {
        [DataMember] public Guid ID { get; set; }
        [DataMember] public string Description { get; set; }
        [DataMember] public int FileSize { get; set; }
    }

    /// <summary>
    /// The request of all three upload operations. Data holds the whole file in memory and travels
    /// inside one message, so the binding's size limits cap the file size. An unset ValidFrom or
    /// ValidTo goes out as DateTime.MinValue.
    /// </summary>
    [DataContract(Namespace = "http://selnotix.aswebservices/ppsdocumentupload")]
    public class SingleFlightDocumentRequest
    {
        [DataMember] public byte[] Data { get; set; }
        [DataMember] public string Description { get; set; }
        [DataMember] public string FileName { get; set; }
        [DataMember] public string Type { get; set; }
        [DataMember] public DateTime ValidFrom { get; set; }
        [DataMember] public DateTime ValidTo { get; set; }
        [DataMember] public Guid Gufi { get; set; }
    }

    /// <summary>
    /// Each operation carries the user name and password as parameters of the message; the three
    /// uploads share one request type and differ only in the operation called.
    /// </summary>
    [ServiceContract(Namespace = "http://selnotix.aswebservices/ppsdocumentupload")]
    public interface IPPSDocumentUpload
    {
        [OperationContract] Document[] GetUploadedDocuments(string userName, string password);
        /// <summary>
        /// A bool result: false is an ordinary return value, while faults and communication errors
        /// are thrown, so callers must handle both.
        /// </summary>
        [OperationContract] bool UploadDocumentToFlight(string userName, string password, SingleFlightDocumentRequest request);
        [OperationContract] bool UploadLoadSheetDocument(string userName, string password, SingleFlightDocumentRequest request);
        [OperationContract] bool UploadSingleEngineOpsDocument(string userName, string password, SingleFlightDocumentRequest request);
    }

    /// <summary>
    /// Forwards each call to Channel, built from the caller's binding and address, and does no work
    /// of its own.
    /// </summary>
    public class PPSDocumentUploadClient : ClientBase<IPPSDocumentUpload>, IPPSDocumentUpload
    {
        public PPSDocumentUploadClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public Document[] GetUploadedDocuments(string userName, string password) => Channel.GetUploadedDocuments(userName, password);
        public bool UploadDocumentToFlight(string userName, string password, SingleFlightDocumentRequest request) => Channel.UploadDocumentToFlight(userName, password, request);
        public bool UploadLoadSheetDocument(string userName, string password, SingleFlightDocumentRequest request) => Channel.UploadLoadSheetDocument(userName, password, request);
        public bool UploadSingleEngineOpsDocument(string userName, string password, SingleFlightDocumentRequest request) => Channel.UploadSingleEngineOpsDocument(userName, password, request);
    }
}
