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
        Tonnes,
        // The plural names that the draft flight, ASFlight and the en-route terrain analysis use; not [EnumMember]s, so the wire keeps the singular names.
        Pounds = Pound,
        Kilograms = Kilogram
    }
}
