/*
 * Names the aircraft by carrying a full Aircraft object inline instead of a reference.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class EmbeddedAircraftSpecification : AircraftSpecification
    {

        public Aircraft Aircraft { get; set; }
    }
}
