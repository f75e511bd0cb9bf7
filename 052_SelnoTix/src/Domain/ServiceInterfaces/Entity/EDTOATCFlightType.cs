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
        CALL = 5,
        FERRY = 6,
    }
}
