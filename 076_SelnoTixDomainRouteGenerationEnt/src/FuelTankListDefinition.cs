/*
 * Defines fuel as an array of separate tanks, each with its own identifier, arm and maximum fuel.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class FuelTankListDefinition : FuelTankDefinition
    {
        public FuelTank[] FuelTanks { get; set; }
    }
}
