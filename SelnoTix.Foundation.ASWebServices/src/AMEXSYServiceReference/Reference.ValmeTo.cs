// Client proxy of the AMEXSY flight-plan message service as the message monitor (103) and the control-panel
// settings (102) use it: the flight-plan list, the messages of a flight, the ATC requests (CNL, DLA, CHG, resend)
// and the account's AMEXSY settings.
namespace SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.Serialization;
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    public partial class FPLListItem
    {
        /// <summary>
        /// This is a second part of FPLListItem. Its DataContract attribute sits on the part in
        /// Reference.cs, and the merged class is serialized as one contract containing the members
        /// of both parts.
        /// </summary>
        [DataMember] public int Id { get; set; }
        [DataMember] public string ATCId { get; set; }
        [DataMember] public string ATCTime { get; set; }
        [DataMember] public string ATCAddr { get; set; }
        [DataMember] public string ATCRoute { get; set; }
        [DataMember] public string ATCAcft { get; set; }
        [DataMember] public bool Cancelled { get; set; }
        [DataMember] public bool Test { get; set; }
        [DataMember] public string StatusString { get; set; }
        [DataMember] public string SchTimeDep { get; set; }
        [DataMember] public string PPSName { get; set; }
        /// <summary>
        /// SaveFPLItemAction takes the same pair, an int actionNeeded and a string action, for a
        /// given fplId.
        /// </summary>
        [DataMember] public int ActionNeeded { get; set; }
        [DataMember] public string Action { get; set; }
        [DataMember] public int FlightLogId { get; set; }
        [DataMember] public string RouteKey { get; set; }
        [DataMember] public string CBRouteKey { get; set; }
    }

    [DataContract(Namespace = "http://selnotix.aswebservices/amexsy")]
    public partial class FPLMessage
    {
        [DataMember] public int Id { get; set; }
        [DataMember] public int FPL_Id { get; set; }
        [DataMember] public string Type { get; set; }
        [DataMember] public string OrigType { get; set; }
        [DataMember] public string Text { get; set; }
        [DataMember] public string Address { get; set; }
        [DataMember] public string UnitName { get; set; }
        /// <summary>
        /// MsgDate is a non-nullable DateTime. If the service omits it, it arrives as
        /// DateTime.MinValue.
        /// </summary>
        [DataMember] public DateTime MsgDate { get; set; }
        [DataMember] public bool Outgoing { get; set; }
    }

    /// <summary>
    /// Rows returned by GetCBFlightLogsNotFiled. SetCBFlightLogNotFiledDisregard takes an int cbId
    /// and a bool, which match the types of Id and Disregard here.
    /// </summary>
    [DataContract(Namespace = "http://selnotix.aswebservices/amexsy")]
    public class CBFlightLog
    {
        [DataMember] public int Id { get; set; }
        [DataMember] public int FlightLogId { get; set; }
        [DataMember] public string FlightId { get; set; }
        [DataMember] public string Dep { get; set; }
        [DataMember] public string Dest { get; set; }
        [DataMember] public DateTime SchTimeDep { get; set; }
        [DataMember] public bool Disregard { get; set; }
        [DataMember] public string PPSName { get; set; }
    }

    /// <summary>
    /// The ItemName "string" makes every entry an element named "string" in the service namespace.
    /// Deriving from List&lt;string&gt; lets callers fill and read it like any list. Both
    /// AMEXSYSettings message-type members use it.
    /// </summary>
    [CollectionDataContract(Namespace = "http://selnotix.aswebservices/amexsy", ItemName = "string")]
    public class ArrayOfString : List<string>
    {
    }

    [ServiceContract(Namespace = "http://selnotix.aswebservices/amexsy")]
    public partial interface IAMEXSY
    {
        /// <summary>
        /// The ServiceContract attribute on this part covers the whole partial IAMEXSY, including
        /// the operations declared in the ControlPanel, Filing and Routes parts. The interval is a
        /// free string whose format the service defines.
        /// </summary>
        [OperationContract] FPLListItem[] GetPPSUserFPLListWithInterval(string userName, string password, string interval);
        [OperationContract] int[] GetPPSUserFPLValidationModeList(string userName, string password);
        [OperationContract] FPLMessage[] GetMsgsForFlight(string userName, string password, int fplId);
        /// <summary>
        /// Unlike GetMsgsForFlight, this looks messages up by the string arcId, an archived flag
        /// and a start date rather than by a numeric fplId.
        /// </summary>
        [OperationContract] FPLMessage[] GetMsgsForArcId(string userName, string password, string arcId, bool archived, DateTime fromDate);
        /// <summary>
        /// GetTestAddressList and GetATCUnitAddressList take no credentials, and neither do
        /// ExistsPendingMessage or GetAMEXSYMsgTypeHelp.
        /// </summary>
        [OperationContract] string[] GetTestAddressList();
        [OperationContract] string[] GetATCUnitAddressList();
        [OperationContract] string GetAllOutgoingFPLAddressesForFlight(string userName, string password, int fplId);
        /// <summary>
        /// The addresses go in as one string and come back as an array, so the service does the
        /// splitting.
        /// </summary>
        [OperationContract] string[] GetAddressGroupList(string userName, string password, string addresses);
        [OperationContract] bool SendTo(string userName, string password, string addresses, string text, int fplId);
        [OperationContract] string RequestATCCNL(string userName, string password, int fplId);
        [OperationContract] string RequestATCDLA(string userName, string password, int fplId, string newTime);
        /// <summary>
        /// Void operations here are still request-reply because IsOneWay is not set. The call
        /// blocks until the service finishes, and service errors come back as exceptions.
        /// </summary>
        [OperationContract] void UpdateEOBT(string userName, string password, int fplId, string newEOBT, int dayAdd);
        [OperationContract] bool ExistsPendingMessage(int fplId);
        [OperationContract] void SaveFPLItemAction(string userName, string password, int fplId, int actionNeeded, string action);
        [OperationContract] string GetAMEXSYMsgTypeHelp(string msgType);
        [OperationContract] CBFlightLog[] GetCBFlightLogsNotFiled(string userName, string password);
        [OperationContract] void SetCBFlightLogNotFiledDisregard(string userName, string password, int cbId, bool disregard);
    }

    public partial class AMEXSYClient : ClientBase<IAMEXSY>, IAMEXSY
    {
        /// <summary>
        /// Binding and address are passed in, so no endpoint configuration is read. ClientBase
        /// opens the channel on the first call. The client has to be closed or aborted after use,
        /// and once its channel is faulted, it can only be aborted.
        /// </summary>
        public AMEXSYClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        /// <summary>
        /// Each member forwards its arguments unchanged through Channel. No retry, caching or null
        /// check is added at this layer.
        /// </summary>
        public FPLListItem[] GetPPSUserFPLListWithInterval(string userName, string password, string interval) => Channel.GetPPSUserFPLListWithInterval(userName, password, interval);
        public int[] GetPPSUserFPLValidationModeList(string userName, string password) => Channel.GetPPSUserFPLValidationModeList(userName, password);
        public FPLMessage[] GetMsgsForFlight(string userName, string password, int fplId) => Channel.GetMsgsForFlight(userName, password, fplId);
        public FPLMessage[] GetMsgsForArcId(string userName, string password, string arcId, bool archived, DateTime fromDate) => Channel.GetMsgsForArcId(userName, password, arcId, archived, fromDate);
        public string[] GetTestAddressList() => Channel.GetTestAddressList();
        public string[] GetATCUnitAddressList() => Channel.GetATCUnitAddressList();
        public string GetAllOutgoingFPLAddressesForFlight(string userName, string password, int fplId) => Channel.GetAllOutgoingFPLAddressesForFlight(userName, password, fplId);
        public string[] GetAddressGroupList(string userName, string password, string addresses) => Channel.GetAddressGroupList(userName, password, addresses);
        public bool SendTo(string userName, string password, string addresses, string text, int fplId) => Channel.SendTo(userName, password, addresses, text, fplId);
        public string RequestATCCNL(string userName, string password, int fplId) => Channel.RequestATCCNL(userName, password, fplId);
        public string RequestATCDLA(string userName, string password, int fplId, string newTime) => Channel.RequestATCDLA(userName, password, fplId, newTime);
        public void UpdateEOBT(string userName, string password, int fplId, string newEOBT, int dayAdd) => Channel.UpdateEOBT(userName, password, fplId, newEOBT, dayAdd);
        public bool ExistsPendingMessage(int fplId) => Channel.ExistsPendingMessage(fplId);
        public void SaveFPLItemAction(string userName, string password, int fplId, int actionNeeded, string action) => Channel.SaveFPLItemAction(userName, password, fplId, actionNeeded, action);
        public string GetAMEXSYMsgTypeHelp(string msgType) => Channel.GetAMEXSYMsgTypeHelp(msgType);
        public CBFlightLog[] GetCBFlightLogsNotFiled(string userName, string password) => Channel.GetCBFlightLogsNotFiled(userName, password);
        public void SetCBFlightLogNotFiledDisregard(string userName, string password, int cbId, bool disregard) => Channel.SetCBFlightLogNotFiledDisregard(userName, password, cbId, disregard);
    }
}
