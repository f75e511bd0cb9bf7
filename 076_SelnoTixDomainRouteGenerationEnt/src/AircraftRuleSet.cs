/*
 * Lists the rule sets an aircraft may follow; EUOps is 0 and therefore the default.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public enum AircraftRuleSet
    {
        EUOps,
        FAA
    }
}
