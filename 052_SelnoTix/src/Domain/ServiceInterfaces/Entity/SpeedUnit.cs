using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    /// <summary>
    /// Values cross the wire by member name, so renaming a member breaks existing clients.
    /// </summary>
    [DataContract(Name="SpeedUnit")]
    public enum SpeedUnit
    {
        [EnumMember]
        Knots,
        [EnumMember]
        Mach,
        [EnumMember]
        KilometersHour,
        // Knot is the name the callers use; not an [EnumMember], so the wire keeps "Knots".
        Knot = Knots,
        // Kilometers is the name the en-route terrain analysis uses for KilometersHour, also off the wire.
        Kilometers = KilometersHour,
        // Names RouteTester uses, off the wire.
        MachNumber = Mach,
        KilometersPerHour = KilometersHour,
        // Names ICAOFlightPlanningLite uses, off the wire.
        KTS = Knots,
        MACH = Mach,
        KT = Knots,
        KM = KilometersHour
    }
}
