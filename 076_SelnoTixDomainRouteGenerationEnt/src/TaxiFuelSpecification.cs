/*
 * An entity with no members, held by FlightCalculationOptions as its taxi fuel setting.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class TaxiFuelSpecification : EntityBase
    {
    }
}
