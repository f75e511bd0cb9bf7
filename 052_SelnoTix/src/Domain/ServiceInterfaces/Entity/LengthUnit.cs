/*
 * Length units sent under the contract name LengthUnit, each an EnumMember numbered 0 to 3 in
 * declaration order.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "LengthUnit")]
    public enum LengthUnit
    {
        [EnumMember]
        Feet,
        [EnumMember]
        Meter,
        [EnumMember]
        Kilometer,
        [EnumMember]
        NauticalMile
    }
}
