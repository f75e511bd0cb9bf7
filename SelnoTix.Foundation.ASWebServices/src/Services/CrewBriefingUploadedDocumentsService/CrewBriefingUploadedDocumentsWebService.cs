/*
 * Data shapes and a wrapper for the crew briefing uploaded-documents service. A document is sent
 * as base64 chunks keyed by its guid through UploadDocumentPartAsync, and AssembleUploadedDocument
 * then sends its DocumentUploadInfo carrying that same guid; UploadStandardDocumentAsync also
 * sends such an info. Account queries return DataSets, or the customer info typed as its
 * interface. Every call but the synchronous AssembleUploadedDocument is wrapped in Task.Run on the
 * thread pool, and the user goes as UserNameString with the password.
 */
using System;
using System.Data;
using System.Runtime.Serialization;
using System.Threading.Tasks;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.CrewBriefingUploadedDocumentsServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.Services.CrewBriefingUploadedDocumentsService
{
    /// <summary>What is sent with an uploaded document: its Guid (the one its parts were sent under), text, file,
    /// expiry, account and recipient (MissionId is the recipient type's id; the fields of the other types are empty).</summary>
    public interface IDocumentUploadInfo
    {
        string Guid { get; set; }
        string Description { get; set; }
        DateTime ExpiresAt { get; set; }
        string FileName { get; set; }
        string PPSName { get; set; }
        int MissionId { get; set; }
        string AirportIcaoIdentifier { get; set; }
        string AircraftType { get; set; }
        string FlightLogId { get; set; }
        string TailNumber { get; set; }
        /// <summary>
        /// A string, not a DateTime like ExpiresAt, so it reaches the service in whatever text form
        /// the caller wrote.
        /// </summary>
        string ScheduledDepartureTime { get; set; }
        string UserName { get; set; }
        string Password { get; set; }
    }

    /// <summary>
    /// The contract namespace puts these members in the service's namespace on the wire; it has to
    /// match the service's type for them to be read.
    /// </summary>
    [DataContract(Namespace = "http://selnotix.aswebservices/crewbriefinguploadeddocuments")]
    public class DocumentUploadInfo : IDocumentUploadInfo
    {
        /// <summary>Not sent: the service knows the account by PPSName.</summary>
        public string UserName { get; set; }
        /// <summary>
        /// Has no DataMember either, so the serializer leaves it out of the message just as it does
        /// UserName.
        /// </summary>
        public string Password { get; set; }
        [DataMember] public string Guid { get; set; }
        [DataMember] public string Description { get; set; }
        [DataMember] public DateTime ExpiresAt { get; set; }
        [DataMember] public string FileName { get; set; }
        [DataMember] public string PPSName { get; set; }
        [DataMember] public int MissionId { get; set; }
        [DataMember] public string AirportIcaoIdentifier { get; set; }
        [DataMember] public string AircraftType { get; set; }
        [DataMember] public string FlightLogId { get; set; }
        [DataMember] public string TailNumber { get; set; }
        [DataMember] public string ScheduledDepartureTime { get; set; }
    }

    /// <summary>The account's uploaded documents: how many, the megabytes they take, the megabytes allowed and the
    /// size at which uploads are blocked.</summary>
    public interface IUploadedDocumentsCustomerInfo
    {
        int UploadedDocumentsCount { get; }
        int UploadedDocumentsTotalSizeMB { get; }
        int UploadedDocumentsAllowedSizeMB { get; }
        int UploadedDocumentsBlockSizeMB { get; }
    }

    [DataContract(Namespace = "http://selnotix.aswebservices/crewbriefinguploadeddocuments")]
    public class UploadedDocumentsCustomerInfo : IUploadedDocumentsCustomerInfo
    {
        [DataMember] public int UploadedDocumentsCount { get; set; }
        [DataMember] public int UploadedDocumentsTotalSizeMB { get; set; }
        [DataMember] public int UploadedDocumentsAllowedSizeMB { get; set; }
        [DataMember] public int UploadedDocumentsBlockSizeMB { get; set; }
    }

    /// <summary>
    /// Holds one CrewBriefingUploadedDocumentsClient through WebServiceClientOwner; the thread-pool
    /// calls all share it, so several of them may be running on it at once.
    /// </summary>
    public class CrewBriefingUploadedDocumentsWebService : WebServiceClientOwner<CrewBriefingUploadedDocumentsClient>, ICrewBriefingUploadedDocumentsService
    {
        public CrewBriefingUploadedDocumentsWebService(CrewBriefingUploadedDocumentsClient client) : base(client)
        {
        }

        public Task<DataSet> GetStandardDocumentListAsync() => Task.Run(() => Client.GetStandardDocumentList());
        /// <summary>
        /// Sends user.UserNameString, whereas the control panel and AMEXSY wrappers send
        /// user.UserName.UserName.
        /// </summary>
        public Task<DataSet> GetDocumentsAsync(IUser user) => Task.Run(() => Client.GetDocuments(user.UserNameString, user.Password));
        /// <summary>
        /// The cast makes Task.Run's type argument the interface; since Task&lt;T&gt; is invariant,
        /// the lambda's own type has to be the interface for the result to be this Task.
        /// </summary>
        public Task<IUploadedDocumentsCustomerInfo> GetUploadedDocumentsCustomerInfoAsync(IUser user) => Task.Run(() => (IUploadedDocumentsCustomerInfo)Client.GetUploadedDocumentsCustomerInfo(user.UserNameString, user.Password));
        /// <summary>
        /// Runs on the thread pool like the Async methods; the bool arrives when the Task
        /// completes.
        /// </summary>
        public Task<bool> DeleteDocument(IUser user, string documentGuid) => Task.Run(() => Client.DeleteDocument(user.UserNameString, user.Password, documentGuid));
        public Task<DataSet> GetAircraftTailsAsync(IUser user) => Task.Run(() => Client.GetAircraftTails(user.UserNameString, user.Password));
        public Task<DataSet> GetSpecificFlightsAsync(IUser user) => Task.Run(() => Client.GetSpecificFlights(user.UserNameString, user.Password));
        public Task<DataSet> GetFlightsAsync(IUser user) => Task.Run(() => Client.GetFlights(user.UserNameString, user.Password));
        public Task<DataSet> GetAircraftTypesAsync(IUser user) => Task.Run(() => Client.GetAircraftTypes(user.UserNameString, user.Password));
        public Task<DataSet> GetAirportsAsync(IUser user) => Task.Run(() => Client.GetAirports(user.UserNameString, user.Password));
        /// <summary>
        /// Each chunk goes as base64 text under the document's guid; the bool is the service's
        /// answer for that chunk.
        /// </summary>
        public Task<bool> UploadDocumentPartAsync(string documentGuid, string base64Chunk) => Task.Run(() => Client.UploadDocumentPart(documentGuid, base64Chunk));
        /// <summary>
        /// The blocking form of AssembleUploadedDocumentAsync below, calling the same operation on
        /// the caller's thread.
        /// </summary>
        public bool AssembleUploadedDocument(DocumentUploadInfo documentUploadInfo) => Client.AssembleUploadedDocument(documentUploadInfo);
        public Task<bool> UploadStandardDocumentAsync(DocumentUploadInfo documentUploadInfo) => Task.Run(() => Client.UploadStandardDocument(documentUploadInfo));
        public Task<bool> AssembleUploadedDocumentAsync(DocumentUploadInfo documentUploadInfo) => Task.Run(() => Client.AssembleUploadedDocument(documentUploadInfo));
    }
}
