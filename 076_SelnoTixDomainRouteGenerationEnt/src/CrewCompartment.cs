/*
 * Crew unit with its crew type and a default crew weight.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class CrewCompartment : AircraftStructureUnit
    {
        public CrewType CrewType { get; set; }
        public Weight DefaultCrewWeight { get; set; }
    }
}
