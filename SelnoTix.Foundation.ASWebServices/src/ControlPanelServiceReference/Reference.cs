// Client proxy of the control panel service: user and group settings, links into the crew
// briefing site and AcuKwik, and the chunked document upload ("SpeciaUpload").
namespace SelnoTix.Foundation.ASWebServices.ControlPanelServiceReference
{
    using System.Data;
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    /// <summary>
    /// This contract sets its namespace explicitly, unlike the border intersection types, so
    /// renaming the CLR namespace leaves its wire names unchanged.
    /// </summary>
    [ServiceContract(Namespace = "http://selnotix.aswebservices/controlpanel")]
    public interface IControlPanel
    {
        /// <summary>
        /// TestConnect is the only operation here that takes no credentials.
        /// </summary>
        [OperationContract] string TestConnect();
        [OperationContract] bool ValidateUserCredentials(string userName, string password);
        /// <summary>
        /// ValidateUserCredentials answers with a bool, whereas ValidatePassword returns a string
        /// whose content the service decides.
        /// </summary>
        [OperationContract] string ValidatePassword(string userName, string password);
        /// <summary>
        /// An untyped DataSet is serialized together with its schema. Callers read tables and
        /// columns by name, so a name change on the service side only shows up at run time.
        /// </summary>
        [OperationContract] DataSet GetGroupInfo(string userName, string password);
        /// <summary>
        /// No offset is passed. A chunk's position in the document is carried only by call order
        /// under the same id and by the firstPart/lastPart flags. Since the call is request-reply,
        /// each chunk completes before the next one is sent.
        /// </summary>
        [OperationContract] void SpeciaUpload_UploadDocumentPart(string id, string chunk, bool firstPart, bool lastPart);
        [OperationContract] string GetAcuKwikLink(string userName, string password, string icaoCode);
        [OperationContract] string GetCrewBriefingFlightMenuLink(string userName, string password);
        [OperationContract] string GetCrewBriefingExtraLink(string userName, string password);
    }

    public class ControlPanelClient : ClientBase<IControlPanel>, IControlPanel
    {
        /// <summary>
        /// The binding and endpoint are supplied by the caller, and the client must be closed or
        /// aborted after use.
        /// </summary>
        public ControlPanelClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public string TestConnect() => Channel.TestConnect();
        public bool ValidateUserCredentials(string userName, string password) => Channel.ValidateUserCredentials(userName, password);
        public string ValidatePassword(string userName, string password) => Channel.ValidatePassword(userName, password);
        public DataSet GetGroupInfo(string userName, string password) => Channel.GetGroupInfo(userName, password);
        public void SpeciaUpload_UploadDocumentPart(string id, string chunk, bool firstPart, bool lastPart) => Channel.SpeciaUpload_UploadDocumentPart(id, chunk, firstPart, lastPart);
        public string GetAcuKwikLink(string userName, string password, string icaoCode) => Channel.GetAcuKwikLink(userName, password, icaoCode);
        public string GetCrewBriefingFlightMenuLink(string userName, string password) => Channel.GetCrewBriefingFlightMenuLink(userName, password);
        public string GetCrewBriefingExtraLink(string userName, string password) => Channel.GetCrewBriefingExtraLink(userName, password);
    }
}
