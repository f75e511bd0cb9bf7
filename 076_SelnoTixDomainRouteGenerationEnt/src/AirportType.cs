/*
 * Lists who operates an airport; Joint is a member of its own.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public enum AirportType
    {
        Civil,
        Military,
        Private,
        Joint
    }
}
