/*
 * Fuel tank definition as one total capacity, with no arms for single tanks.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class SimpleFuelTankDefinition : FuelTankDefinition
    {
        public Weight FuelCapacity { get; set; }
    }
}
