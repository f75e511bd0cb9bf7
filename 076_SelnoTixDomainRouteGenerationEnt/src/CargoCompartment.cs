/*
 * Structure unit that adds the maximum cargo weight the compartment can take.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class CargoCompartment : AircraftStructureUnit
    {
        public Weight MaxCargoWeight { get; set; }
    }
}
