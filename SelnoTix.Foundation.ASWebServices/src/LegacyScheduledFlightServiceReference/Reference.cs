// Client proxy of the legacy scheduled-flight service: an airline's schedule (107
// UploadScheduleFlights) uploaded as one list of flights. The flight, list and response types keep
// the namespace of the old upload library, ASUploadScheduleFlightsLegacy, that its callers import.
namespace ASUploadScheduleFlightsLegacy
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.Serialization;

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
        [DataMember] public DateTime STD { get; set; }
        [DataMember] public DateTime STA { get; set; }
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
        [DataMember] public string CA1 { get; set; }
        [DataMember] public string CA2 { get; set; }
        [DataMember] public string CA3 { get; set; }
        [DataMember] public string CA4 { get; set; }
        [DataMember] public string CA5 { get; set; }
        [DataMember] public string CA6 { get; set; }
    }

    [CollectionDataContract(Namespace = "http://selnotix.aswebservices/legacyscheduledflight", ItemName = "clsUploadFlight")]
    public class ArrayOfClsUploadFlight : List<clsUploadFlight>
    {
    }

    [DataContract(Namespace = "http://selnotix.aswebservices/legacyscheduledflight")]
    public class clsResponse
    {
        [DataMember] public bool SUCCEED { get; set; }
        [DataMember] public string ERRORMESSAGE { get; set; }
    }
}

namespace SelnoTix.Foundation.ASWebServices.LegacyScheduledFlightServiceReference
{
    using System.ServiceModel;
    using System.ServiceModel.Channels;
    using ASUploadScheduleFlightsLegacy;

    [ServiceContract(Namespace = "http://selnotix.aswebservices/legacyscheduledflight")]
    public interface ILegacyScheduledFlight
    {
        [OperationContract] clsResponse UploadFlights(string ppsName, ArrayOfClsUploadFlight flights);
    }

    public class LegacyScheduledFlightClient : ClientBase<ILegacyScheduledFlight>, ILegacyScheduledFlight
    {
        public LegacyScheduledFlightClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public clsResponse UploadFlights(string ppsName, ArrayOfClsUploadFlight flights) => Channel.UploadFlights(ppsName, flights);
    }
}
