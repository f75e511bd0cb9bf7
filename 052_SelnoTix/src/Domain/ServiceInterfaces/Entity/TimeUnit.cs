using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    /// <summary>
    /// The wire name is spelled TimeUNit, and clients must match it exactly.
    /// </summary>
    [DataContract(Name = "TimeUNit")]
    public enum TimeUnit
    {
        [EnumMember]
        Seconds,
        [EnumMember]
        Minutes,
        [EnumMember]
        Hours,
        // Names RouteTester uses; off the wire, as is DecimalHour.
        Minute = Minutes,
        Hour = Hours,
        DecimalHour
    }
}
