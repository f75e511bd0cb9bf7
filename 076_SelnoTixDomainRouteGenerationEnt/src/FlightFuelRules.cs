/*
 * An entity with no fields, which FlightSpecification.FuelRules refers to.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class FlightFuelRules : EntityBase
    {
    }
}
