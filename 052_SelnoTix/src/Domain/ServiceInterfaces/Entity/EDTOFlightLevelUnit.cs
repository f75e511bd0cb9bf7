using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "FlightLevelUnit")]
    public enum EDTOFlightLevelUnit
    {
        [EnumMember]
        FlightLevel,
        [EnumMember]
        VisualFlightRules,
        [EnumMember]
        PlainAltitude,
        /// <summary>
        /// These two express levels in metric units.
        /// </summary>
        [EnumMember]
        StandardMetricLevel,
        [EnumMember]
        PlaintAltitude_M,
        // ICAOFlightPlanningLite's ICAO unit letters, off the wire.
        F = FlightLevel,
        V = VisualFlightRules,
        A = PlainAltitude,
        S = StandardMetricLevel,
        M = PlaintAltitude_M
    }
}
