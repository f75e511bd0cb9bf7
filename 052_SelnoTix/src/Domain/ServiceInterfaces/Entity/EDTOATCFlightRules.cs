using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    /// <summary>
    /// Wire name drops the EDTO prefix; members go on the wire by their names.
    /// </summary>
    [DataContract(Name = "ATCFlightRules")]
    public enum EDTOATCFlightRules
    {
        [EnumMember]
        IFR,
        [EnumMember]
        VFR,
        [EnumMember]
        IFR_THEN_VFR,
        [EnumMember]
        VFR_THEN_IFR
    }
}
