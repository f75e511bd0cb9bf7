// Client proxy of the AMEXSY service as the control-panel settings (102) use it: an account's notification
// settings (which message types go out by SMS or e-mail, and to which address).
namespace SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference
{
    using System.Runtime.Serialization;
    using System.ServiceModel;

    /// <summary>
    /// Settings read by GetAMEXSYSettings and written back by SetAMEXSYSettings. The contract
    /// namespace has to match the one the service uses. If it does not, the serializer does not
    /// recognise the element and the call fails.
    /// </summary>
    [DataContract(Namespace = "http://selnotix.aswebservices/amexsy")]
    public class AMEXSYSettings
    {
        [DataMember] public string PPSName { get; set; }
        [DataMember] public bool SMSActive { get; set; }
        [DataMember] public bool EmailActive { get; set; }
        [DataMember] public string EmailAddress { get; set; }
        /// <summary>
        /// ArrayOfString writes each entry as a "string" element. A null list goes out as a nil
        /// element, while an empty list goes out as an element with no children, so the service can
        /// tell the two apart.
        /// </summary>
        [DataMember] public ArrayOfString SMSMessageTypes { get; set; }
        [DataMember] public ArrayOfString EmailMessageTypes { get; set; }
        [DataMember] public bool CheckForCBFlightlogsNotFiled { get; set; }
    }

    public partial interface IAMEXSY
    {
        [OperationContract] AMEXSYSettings GetAMEXSYSettings(string userName, string password);
        [OperationContract] string[] GetAMEXSYNotifyTypes(string userName, string password);
        /// <summary>
        /// The reply is a plain string, and the proxy passes it back as received without checking
        /// it, so the caller has to interpret it.
        /// </summary>
        [OperationContract] string SetAMEXSYSettings(string userName, string password, AMEXSYSettings settings);
    }

    public partial class AMEXSYClient
    {
        /// <summary>
        /// The ClientBase&lt;IAMEXSY&gt; base and the constructor of this partial class are
        /// declared in the ValmeTo part. Each member forwards through that Channel, so SOAP faults
        /// and transport errors reach the caller as exceptions.
        /// </summary>
        public AMEXSYSettings GetAMEXSYSettings(string userName, string password) => Channel.GetAMEXSYSettings(userName, password);
        public string[] GetAMEXSYNotifyTypes(string userName, string password) => Channel.GetAMEXSYNotifyTypes(userName, password);
        public string SetAMEXSYSettings(string userName, string password, AMEXSYSettings settings) => Channel.SetAMEXSYSettings(userName, password, settings);
    }
}
