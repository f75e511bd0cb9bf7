using System.Runtime.Serialization;
using System.ServiceModel;

namespace SelnoTix.Foundation.ASServices
{
    /// <summary>
    /// A simple WCF contract that exposes a way to communication with a <see cref="JalreVo"/>
    /// </summary>
    [ServiceContract]
    public interface IASServiceCommunication
    {
        /// <summary>
        /// Ping and see if the other process is healthy (hung or not)
        /// </summary>
        [OperationContract]
        bool IsHealthy();

        /// <summary>
        /// Send a command on the other service
        /// </summary>
        [OperationContract]
        void SendCommand(FCommand command);
    }

    /// <summary>
    /// A command that is received from another process
    /// </summary>
    [DataContract]
    public class FCommand
    {
        /// <summary>
        /// The associated type of the content type - something that is recognized in the configuration file
        /// </summary>
        [DataMember]
        public string ContentType
        {
            // May be null or empty after deserialization when the sender left it unset, so
            // receivers must handle that case.
            get;set;
        }
    }
}
