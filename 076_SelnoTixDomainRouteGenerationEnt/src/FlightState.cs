/*
 * Lists flight phases in order from Ramp to OnBlock, numbered 0 to 4.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public enum FlightState
    {
        Ramp,
        Climb,
        Cruise,
        Descend,
        OnBlock
    }
}
