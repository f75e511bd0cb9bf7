// Client proxy of the AMEXSY flight-plan message service: the messages sent and received for a flight
// of the flight list (what Fastrouting's flight list, 093, reads of them).
namespace SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference
{
    using System;
    using System.Runtime.Serialization;
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    public partial class FPLListItem
    {
        [DataMember] public int Id { get; set; }
        [DataMember] public string ATCId { get; set; }
        [DataMember] public DateTime SchTimeDep { get; set; }
    }

    /// <summary>One ATS message of a flight (FPL, CHG, DLA, CNL, ACK ...), as its text.</summary>
    [DataContract(Namespace = "http://selnotix.aswebservices/amexsy")]
    public partial class FPLMessage
    {
        [DataMember] public string Text { get; set; }
    }

    [ServiceContract(Namespace = "http://selnotix.aswebservices/amexsy")]
    public partial interface IAMEXSY
    {
        /// <summary>The messages of the flight-list item fplId, oldest first.</summary>
        [OperationContract] FPLMessage[] GetMsgsForFlight(string userName, string password, string accountId, int fplId);
    }

    public partial class AMEXSYClient : ClientBase<IAMEXSY>
    {
        public AMEXSYClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public FPLMessage[] GetMsgsForFlight(string userName, string password, string accountId, int fplId)
            => Channel.GetMsgsForFlight(userName, password, accountId, fplId);
    }
}
