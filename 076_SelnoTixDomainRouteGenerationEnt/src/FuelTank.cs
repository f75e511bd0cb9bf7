/*
 * Structure unit that adds the maximum fuel this tank holds.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class FuelTank : AircraftStructureUnit
    {
        public Weight MaxFuel { get; set; }
    }
}
