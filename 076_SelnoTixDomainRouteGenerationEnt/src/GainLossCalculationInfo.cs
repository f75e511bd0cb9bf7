/*
 * Holds the fuel prices at departure and at destination as Currency amounts for the gain-loss
 * calculation.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class GainLossCalculationInfo : EntityBase
    {
        public Currency FuelPriceAtDeparture { get; set; }

        public Currency FuelPriceAtDestination { get; set; }
    }
}
