/*
 * Lists flight type categories; ATCData and RouteSpecification hold it as nullable, so null means
 * no type was given.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public enum ATCFlightType
    {
        Scheduled,
        NotScheduled,
        Military,
        Other,
        General
    }
}
