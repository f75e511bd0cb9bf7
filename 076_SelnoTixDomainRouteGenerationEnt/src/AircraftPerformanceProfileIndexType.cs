/*
 * Lists what a performance profile index is based on; Nil is 0 and therefore the default value.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public enum AircraftPerformanceProfileIndexType
    {
        Nil,
        Mach,
        Cost,
        TrueAirSpeed
    }
}
