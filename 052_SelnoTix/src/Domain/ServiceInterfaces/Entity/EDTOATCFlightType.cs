using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    /// <summary>
    /// Every member must keep its EnumMember mark or serializing that value will throw.
    /// </summary>
    [DataContract(Name = "ATCFlightType")]
    public enum EDTOATCFlightType
    {
        [EnumMember]
        Scheduled,
        [EnumMember]
        NonScheduled,
        [EnumMember]
        General,
        [EnumMember]
        Military,
        [EnumMember]
        Other,
        [EnumMember]
        CALL = 5,
        [EnumMember]
        FERRY = 6,
        // The name RouteTester uses for Other (ICAO type X); off the wire.
        SPECIALFLIGHT = Other,
        // ASFlight's names of the flights that ICAO files as type X; off the wire.
        Special = Other,
        Informational = Other,
        Lifeguard = 7,
        PrivateFlight,
        VIP,
        VitalFlight,
        // ICAOFlightPlanningLite's names, off the wire; INVALID is its ICAO type X.
        GENERAL_AVIATION = General,
        NON_SCHEDULED = NonScheduled,
        INVALID = Other,
    }
}
