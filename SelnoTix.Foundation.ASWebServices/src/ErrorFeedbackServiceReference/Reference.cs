// Client proxy of the error feedback service: error reports and error files sent in chunks.
namespace SelnoTix.Foundation.ASWebServices.ErrorFeedbackServiceReference
{
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    [ServiceContract(Namespace = "http://selnotix.aswebservices/errorfeedback")]
    public interface IErrorFeedback
    {
        /// <summary>
        /// The operation is request-reply even though it returns void, so the call waits for the
        /// service, and a fault is thrown here.
        /// </summary>
        [OperationContract] void SendErrorDBWithApplicationName(string userName, string ppsName, string machineName, string subject, string message, string applicationName);
        /// <summary>
        /// The long returned here is the errorId that SendErrorFile and SaveErrorFileToDatabase
        /// take. The client keeps no state, so the caller must carry the id from this call into the
        /// file calls.
        /// </summary>
        [OperationContract] long GetErrorId(string userName, string accountName, string machineName, string subject, string errorText, string product);
        /// <summary>
        /// Each call sends one chunk as base64 text, and the caller does the splitting and
        /// encoding. Base64 turns every 3 bytes into 4 characters, so a 3,000-byte chunk becomes
        /// 4,000 characters of message.
        /// </summary>
        [OperationContract] void SendErrorFile(long errorId, string base64Chunk);
        [OperationContract] bool SaveErrorFileToDatabase(long errorId, string fileName);
    }

    public class ErrorFeedbackClient : ClientBase<IErrorFeedback>, IErrorFeedback
    {
        public ErrorFeedbackClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public void SendErrorDBWithApplicationName(string userName, string ppsName, string machineName, string subject, string message, string applicationName)
            => Channel.SendErrorDBWithApplicationName(userName, ppsName, machineName, subject, message, applicationName);
        public long GetErrorId(string userName, string accountName, string machineName, string subject, string errorText, string product)
            => Channel.GetErrorId(userName, accountName, machineName, subject, errorText, product);
        public void SendErrorFile(long errorId, string base64Chunk) => Channel.SendErrorFile(errorId, base64Chunk);
        /// <summary>
        /// The bool from the service is returned unchanged.
        /// </summary>
        public bool SaveErrorFileToDatabase(long errorId, string fileName) => Channel.SaveErrorFileToDatabase(errorId, fileName);
    }
}
