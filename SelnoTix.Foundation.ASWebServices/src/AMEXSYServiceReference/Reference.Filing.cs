// Client proxy of the AMEXSY service as the flight-plan filing (027's AMEXSYFlightUploaderBase, for 110's
// uploaders and 116's dispatch) calls it: an ICAO flight plan, field by field, is filed and sent to its AFTN
// addresses; the reply carries the id of the filed plan and the message sent.
namespace SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference
{
    using System;
    using System.Runtime.Serialization;
    using System.ServiceModel;

    /// <summary>An ICAO flight plan as filed: items 7-19 and the addresses, with the PPS data of the flight.</summary>
    [DataContract(Namespace = "http://selnotix.aswebservices/amexsy")]
    public class FPL
    {
        /// <summary>
        /// DataMember names default to the property names. Renaming any property here therefore
        /// changes the element name on the wire, and the service no longer finds that value. Every
        /// field, times included, is a string, so its format is left entirely to the caller.
        /// </summary>
        [DataMember] public string FlightLogID { get; set; }
        [DataMember] public string PPSName { get; set; }
        [DataMember] public string PPSRemark { get; set; }
        [DataMember] public string RouteKey { get; set; }
        [DataMember] public string AutoMan { get; set; }
        [DataMember] public string SMS { get; set; }
        [DataMember] public string SchTimeDep { get; set; }
        [DataMember] public string ATCID { get; set; }
        [DataMember] public string ATCRule { get; set; }
        [DataMember] public string ATCType { get; set; }
        [DataMember] public string ATCNum { get; set; }
        [DataMember] public string ATCTOA { get; set; }
        [DataMember] public string ATCWake { get; set; }
        [DataMember] public string ATCEqui { get; set; }
        [DataMember] public string ATCSSR { get; set; }
        [DataMember] public string ATCDep { get; set; }
        [DataMember] public string ATCTime { get; set; }
        [DataMember] public string ATCSpeed { get; set; }
        [DataMember] public string ATCFL { get; set; }
        [DataMember] public string ATCRoute { get; set; }
        [DataMember] public string ATCDest { get; set; }
        [DataMember] public string ATCEET { get; set; }
        [DataMember] public string ATCAlt1 { get; set; }
        [DataMember] public string ATCAlt2 { get; set; }
        [DataMember] public string ATCInfo { get; set; }
        [DataMember] public string ATCEndu { get; set; }
        [DataMember] public string ATCPers { get; set; }
        [DataMember] public string ATCRadi { get; set; }
        [DataMember] public string ATCSurv { get; set; }
        [DataMember] public string ATCJack { get; set; }
        [DataMember] public string ATCDing { get; set; }
        [DataMember] public string ATCCap { get; set; }
        [DataMember] public string ATCCover { get; set; }
        [DataMember] public string ATCColo { get; set; }
        [DataMember] public string ATCAcco { get; set; }
        [DataMember] public string ATCRem { get; set; }
        [DataMember] public string ATCPIC { get; set; }
        [DataMember] public string ACFTRegNumber { get; set; }
        [DataMember] public string ATCAddr { get; set; }
    }

    /// <summary>
    /// Reply of UploadAndSendFPL. When Success is false, ErrorMessage carries the service's text.
    /// FPLId is an int like the fplId that the message-monitor operations take, and it deserializes
    /// to 0 if the service leaves it out.
    /// </summary>
    [DataContract(Namespace = "http://selnotix.aswebservices/amexsy")]
    public class UploadFPLResult
    {
        [DataMember] public bool Success { get; set; }
        [DataMember] public string ErrorMessage { get; set; }
        [DataMember] public int FPLId { get; set; }
        [DataMember] public string FPLMessage { get; set; }
    }

    public partial interface IAMEXSY
    {
        /// <summary>
        /// A single request-reply call both files and sends the plan. It returns only after the
        /// service answers, and any SOAP fault surfaces as an exception rather than as Success
        /// false. The gufi travels beside the FPL rather than inside it.
        /// </summary>
        [OperationContract] UploadFPLResult UploadAndSendFPL(string userName, string password, Guid gufi, FPL fpl);
    }

    public partial class AMEXSYClient
    {
        /// <summary>
        /// The arguments are forwarded unchanged through the channel of the shared AMEXSYClient,
        /// with nothing added or checked here.
        /// </summary>
        public UploadFPLResult UploadAndSendFPL(string userName, string password, Guid gufi, FPL fpl) => Channel.UploadAndSendFPL(userName, password, gufi, fpl);
    }
}
