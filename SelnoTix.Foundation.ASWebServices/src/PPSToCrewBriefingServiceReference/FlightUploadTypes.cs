// Data types of the PPS-to-crew-briefing service's flight uploads: the flight a main log, route or status belongs to,
// the answer to an FMS upload and the status of an uploaded flight.
namespace SelnoTix.Foundation.ASWebServices.PPSToCrewBriefingServiceReference
{
    using System.Runtime.Serialization;

    [DataContract(Namespace = "http://selnotix.aswebservices/ppstocrewbriefing")]
    public class FlightInfo
    {
        [DataMember] public System.Guid GUIDid { get; set; }
        [DataMember] public string PPSName { get; set; }
        [DataMember] public string FlightNumber { get; set; }
        [DataMember] public string STD { get; set; }
    }

    [DataContract(Namespace = "http://selnotix.aswebservices/ppstocrewbriefing")]
    public class UploadFMSResult
    {
        [DataMember] public int Result { get; set; }
        [DataMember] public string ResultDescription { get; set; }
    }

    [DataContract(Namespace = "http://selnotix.aswebservices/ppstocrewbriefing")]
    public class FlightStatus
    {
        [DataMember] public int CBFlightlogId { get; set; }
        [DataMember] public string DownloadedByUser { get; set; }
        [DataMember] public string DownloadedTime { get; set; }
    }
}
