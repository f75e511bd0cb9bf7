using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    /// <summary>
    /// Pound is the default value, so an unset weight unit reads as pounds.
    /// </summary>
    [DataContract(Name = "WeightUnit")]
    public enum WeightUnit
    {
        [EnumMember]
        Pound,
        [EnumMember]
        Kilogram,
        [EnumMember]
        Tonnes
    }
}
