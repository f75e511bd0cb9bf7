/*
 * Lists airport lighting levels and kinds, with None as the last member.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public enum AirportLighting
    {
        Low,
        Medium,
        High,
        STRB,
        NSTD,
        None
    }
}
