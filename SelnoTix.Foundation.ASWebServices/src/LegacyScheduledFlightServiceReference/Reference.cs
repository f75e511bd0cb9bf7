// Client proxy of the legacy scheduled-flight service: an airline's schedule (107
// UploadScheduleFlights) uploaded as one list of flights. The flight, list and response types keep
// the namespace of the old upload library, ASUploadScheduleFlightsLegacy, that its callers import.
namespace ASUploadScheduleFlightsLegacy
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.Serialization;

    /// <summary>
    /// One flight of an upload, sent inside the ArrayOfClsUploadFlight of UploadFlights and read
    /// back by GetUploadedFlights. The DataContractSerializer matches members by name within this
    /// namespace. A renamed property, or a changed namespace, no longer matches, so its value
    /// arrives as the type's default instead of causing an error.
    /// </summary>
    [DataContract(Namespace = "http://selnotix.aswebservices/legacyscheduledflight")]
    public class clsUploadFlight
    {
        [DataMember] public string PPSNAME { get; set; }
        [DataMember] public string RefNumber { get; set; }
        [DataMember] public string ACFT { get; set; }
        [DataMember] public string FLT { get; set; }
        [DataMember] public string DEP { get; set; }
        [DataMember] public string DEST { get; set; }
        [DataMember] public string ALT1 { get; set; }
        [DataMember] public string ALT2 { get; set; }
        /// <summary>
        /// STD and STA are non-nullable DateTime values, so an unset time goes out as
        /// DateTime.MinValue; the retrieved clsFlightInfoPPS carries its times as strings instead.
        /// </summary>
        [DataMember] public DateTime STD { get; set; }
        [DataMember] public DateTime STA { get; set; }
        /// <summary>
        /// PAX and the MALE, FEMALE, CHILD and INFANT counts are separate ints sent as given;
        /// nothing in this class ties the total to the split.
        /// </summary>
        [DataMember] public int PAX { get; set; }
        [DataMember] public int MALE { get; set; }
        [DataMember] public int FEMALE { get; set; }
        [DataMember] public int CHILD { get; set; }
        [DataMember] public int INFANT { get; set; }
        [DataMember] public int CARGO { get; set; }
        [DataMember] public string FL { get; set; }
        [DataMember] public string CMD { get; set; }
        [DataMember] public string COP { get; set; }
        [DataMember] public string ACM { get; set; }
        [DataMember] public string ACM2 { get; set; }
        /// <summary>
        /// CA1 to CA6 are six fixed slots; a seventh would need a new member here and on the
        /// service.
        /// </summary>
        [DataMember] public string CA1 { get; set; }
        [DataMember] public string CA2 { get; set; }
        [DataMember] public string CA3 { get; set; }
        [DataMember] public string CA4 { get; set; }
        [DataMember] public string CA5 { get; set; }
        [DataMember] public string CA6 { get; set; }
        // What the service keeps beside an uploaded flight (the flight list reads these).
        [DataMember] public int ID { get; set; }
        [DataMember] public string UniqueID { get; set; }
        /// <summary>
        /// AUTOMAN holds the dispatch flag that SetAutoMan writes for the flight given by the int
        /// ID above; this proxy passes the text through unchanged.
        /// </summary>
        [DataMember] public string AUTOMAN { get; set; }
        [DataMember] public string ATCCallsign { get; set; }
        [DataMember] public string CustomerMeta { get; set; }
        [DataMember] public string CBRouteKey { get; set; }
        [DataMember] public string FlightlogID { get; set; }
        [DataMember] public string CBLogDownloadedBy { get; set; }
        /// <summary>
        /// CBLogDownloadedTime is a non-nullable DateTime, so a log never downloaded cannot show as
        /// null, and a missing element in the reply leaves default(DateTime).
        /// </summary>
        [DataMember] public DateTime CBLogDownloadedTime { get; set; }
    }

    /// <summary>
    /// A named collection type, so the list in UploadFlights is written with each item as a
    /// clsUploadFlight element in the service namespace; the ItemName must stay in step with the
    /// service schema.
    /// </summary>
    [CollectionDataContract(Namespace = "http://selnotix.aswebservices/legacyscheduledflight", ItemName = "clsUploadFlight")]
    public class ArrayOfClsUploadFlight : List<clsUploadFlight>
    {
    }

    /// <summary>
    /// The proxy returns this object unchanged, so a SUCCEED of false reaches the caller as a
    /// normal return value, not an exception, and must be checked.
    /// </summary>
    [DataContract(Namespace = "http://selnotix.aswebservices/legacyscheduledflight")]
    public class clsResponse
    {
        [DataMember] public bool SUCCEED { get; set; }
        [DataMember] public string ERRORMESSAGE { get; set; }
    }
}

namespace SelnoTix.Foundation.ASWebServices.LegacyScheduledFlightServiceReference
{
    using System;
    using System.Runtime.Serialization;
    using System.ServiceModel;
    using System.ServiceModel.Channels;
    using ASUploadScheduleFlightsLegacy;

    /// <summary>
    /// WCF builds each operation's action from this namespace, the interface name and the method
    /// name, so renaming any of them breaks calls to the existing service.
    /// </summary>
    [ServiceContract(Namespace = "http://selnotix.aswebservices/legacyscheduledflight")]
    public interface ILegacyScheduledFlight
    {
        /// <summary>
        /// ppsName names the account for the whole upload, separately from the PPSNAME in each
        /// flight; nothing here checks that they agree.
        /// </summary>
        [OperationContract] clsResponse UploadFlights(string ppsName, ArrayOfClsUploadFlight flights);

        /// <summary>The scheduled flights of the account, with what the crew briefing and the filing hold of each.</summary>
        [OperationContract] clsFlightInfoPPS[] RetrieveLegacyScheduledFlights(string ppsName);

        /// <summary>The flights uploaded for the account, each with its id and dispatch flag.</summary>
        [OperationContract] clsUploadFlight[] GetUploadedFlights(string ppsName);

        /// <summary>Sets the automatic/manual dispatch flag of the uploaded flight with the id.</summary>
        [OperationContract] void SetAutoMan(int id, string autoMan);
    }

    /// <summary>
    /// Each method forwards to Channel, which ClientBase creates from the constructor's binding and
    /// address. A channel that faults on a communication error stays faulted, so a new client is
    /// needed after one, and a faulted client should be aborted rather than closed.
    /// </summary>
    public class LegacyScheduledFlightClient : ClientBase<ILegacyScheduledFlight>, ILegacyScheduledFlight
    {
        /// <summary>
        /// No configuration file is read: binding, security and endpoint come entirely from the
        /// caller.
        /// </summary>
        public LegacyScheduledFlightClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        /// <summary>
        /// Blocks the calling thread until the reply arrives; faults and communication errors are
        /// thrown from here.
        /// </summary>
        public clsResponse UploadFlights(string ppsName, ArrayOfClsUploadFlight flights) => Channel.UploadFlights(ppsName, flights);

        /// <summary>
        /// Task.Run runs the blocking UploadFlights on a thread-pool thread and wraps its
        /// clsResponse in an UploadFlightsResponse. An exception faults the task and is rethrown on
        /// await. This is the only async method of the client.
        /// </summary>
        public System.Threading.Tasks.Task<UploadFlightsResponse> UploadFlightsAsync(string ppsName, ArrayOfClsUploadFlight flights)
            => System.Threading.Tasks.Task.Run(() => new UploadFlightsResponse { UploadFlightsResult = UploadFlights(ppsName, flights) });

        public clsFlightInfoPPS[] RetrieveLegacyScheduledFlights(string ppsName) => Channel.RetrieveLegacyScheduledFlights(ppsName);

        public clsUploadFlight[] GetUploadedFlights(string ppsName) => Channel.GetUploadedFlights(ppsName);

        /// <summary>
        /// Not marked one-way, so the call still waits for the service's reply, and a fault is
        /// thrown here even though nothing is returned.
        /// </summary>
        public void SetAutoMan(int id, string autoMan) => Channel.SetAutoMan(id, autoMan);
    }

    /// <summary>The reply of an upload made with UploadFlightsAsync.</summary>
    public class UploadFlightsResponse
    {
        public clsResponse UploadFlightsResult { get; set; }
    }

    /// <summary>
    /// A scheduled flight as the legacy service keeps it: the schedule (dates as text), the crew
    /// briefing's copy (CB..., counts and dates as text) and the filed plan (FP...).
    /// </summary>
    [DataContract(Namespace = "http://selnotix.aswebservices/legacyscheduledflight")]
    public class clsFlightInfoPPS
    {
        [DataMember] public int ID { get; set; }
        /// <summary>
        /// UNIQUEGUID is a Guid, while clsUploadFlight keeps its UniqueID as a string.
        /// </summary>
        [DataMember] public Guid UNIQUEGUID { get; set; }
        [DataMember] public string PPSNAME { get; set; }
        [DataMember] public string FLT { get; set; }
        [DataMember] public string ATCCallsign { get; set; }
        [DataMember] public string ACFT { get; set; }
        [DataMember] public string DEP { get; set; }
        [DataMember] public string DEST { get; set; }
        [DataMember] public string ALT1 { get; set; }
        [DataMember] public string ALT2 { get; set; }
        [DataMember] public string STD { get; set; }
        [DataMember] public string STA { get; set; }
        [DataMember] public string FL { get; set; }
        /// <summary>
        /// AUTOMAN and CBAutoMan further down are separate members, and this class does not keep
        /// them equal.
        /// </summary>
        [DataMember] public string AUTOMAN { get; set; }
        /// <summary>
        /// The schedule's counts are ints, while the crew briefing's CBPAX to CBINFANT are strings
        /// and must be parsed before they are compared.
        /// </summary>
        [DataMember] public int PAX { get; set; }
        [DataMember] public int MALE { get; set; }
        [DataMember] public int FEMALE { get; set; }
        [DataMember] public int CHILD { get; set; }
        [DataMember] public int INFANT { get; set; }
        [DataMember] public int CARGO { get; set; }
        [DataMember] public string CMD { get; set; }
        [DataMember] public string COP { get; set; }
        [DataMember] public string ACM { get; set; }
        [DataMember] public string ACM2 { get; set; }
        [DataMember] public string CA1 { get; set; }
        [DataMember] public string CA2 { get; set; }
        [DataMember] public string CA3 { get; set; }
        [DataMember] public string CA4 { get; set; }
        [DataMember] public string CA5 { get; set; }
        [DataMember] public string CA6 { get; set; }
        [DataMember] public string TelrerexRouteKey { get; set; }
        [DataMember] public string RouteSource { get; set; }
        /// <summary>
        /// CBFlightLogID is text, while SetCBAUTOMAN and GetOptimizedRoute of the crew-briefing
        /// service take flight log ids as int, so it must be parsed, with an empty value handled,
        /// before such a call.
        /// </summary>
        [DataMember] public string CBFlightLogID { get; set; }
        [DataMember] public string CBGuid { get; set; }
        [DataMember] public string CBACFT { get; set; }
        [DataMember] public string CBDEP { get; set; }
        [DataMember] public string CBDEST { get; set; }
        [DataMember] public string CBALT1 { get; set; }
        [DataMember] public string CBALT2 { get; set; }
        [DataMember] public string CBSTD { get; set; }
        [DataMember] public string CBSTA { get; set; }
        [DataMember] public string CBUploadTime { get; set; }
        [DataMember] public string CBFL { get; set; }
        [DataMember] public string CBAutoMan { get; set; }
        [DataMember] public string CBPAX { get; set; }
        [DataMember] public string CBMALE { get; set; }
        [DataMember] public string CBFEMALE { get; set; }
        [DataMember] public string CBCHILD { get; set; }
        [DataMember] public string CBINFANT { get; set; }
        [DataMember] public string CBCMD { get; set; }
        [DataMember] public string CBCOP { get; set; }
        [DataMember] public string CBACM { get; set; }
        [DataMember] public string CBACM2 { get; set; }
        [DataMember] public string CBCA1 { get; set; }
        [DataMember] public string CBCA2 { get; set; }
        [DataMember] public string CBCA3 { get; set; }
        [DataMember] public string CBCA4 { get; set; }
        [DataMember] public string CBCA5 { get; set; }
        [DataMember] public string CBCA6 { get; set; }
        /// <summary>
        /// These CBDEST members are ints, unlike the other CB members; a missing element leaves 0,
        /// which cannot be told from a real zero.
        /// </summary>
        [DataMember] public int CBDESTMIN { get; set; }
        [DataMember] public int CBDESTBFL { get; set; }
        [DataMember] public int CBDESTBFUEL { get; set; }
        [DataMember] public int CBDESTCUSTDIFF { get; set; }
        [DataMember] public int CBDESTMINFUEL { get; set; }
        [DataMember] public int CBDESTGL { get; set; }
        [DataMember] public int CBDESTMAXFUEL { get; set; }
        [DataMember] public int CBDESTACTFUEL { get; set; }
        [DataMember] public string CBRouteKey { get; set; }
        [DataMember] public string CBRouteId { get; set; }
        [DataMember] public string CBRouteName { get; set; }
        [DataMember] public string CBRouteRemarks { get; set; }
        [DataMember] public string CBATCRoute { get; set; }
        [DataMember] public string CBLastOptimizedRouteTime { get; set; }
        [DataMember] public string FPACFT { get; set; }
        [DataMember] public string FPDEP { get; set; }
        [DataMember] public string FPDEST { get; set; }
        [DataMember] public string FPALT1 { get; set; }
        [DataMember] public string FPALT2 { get; set; }
        [DataMember] public string FPSTD { get; set; }
        [DataMember] public string FPFL { get; set; }
        [DataMember] public string FPRoute { get; set; }
        [DataMember] public string FPSTATUS { get; set; }
    }
}
