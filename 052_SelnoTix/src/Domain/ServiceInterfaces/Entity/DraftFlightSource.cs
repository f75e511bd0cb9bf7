using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    /// <summary>
    /// Only members marked EnumMember serialize; adding one without it fails at send time.
    /// </summary>
    [DataContract(Name = "DraftFlightSource")]
    public enum DraftFlightSource
    {
        [EnumMember]
        Local,
        [EnumMember]
        FlightList,
        [EnumMember]
        None,
        // FlightPlanning's names (no EnumMember: they go out as the member they stand for)
        Database = FlightList,
        StandAlone = None
    }
}
