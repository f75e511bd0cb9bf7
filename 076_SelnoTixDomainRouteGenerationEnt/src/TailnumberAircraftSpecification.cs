/*
 * Names the aircraft by a tail number string alone.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class TailnumberAircraftSpecification : AircraftSpecification
    {
        public string Tailnumber { get; set; }
    }
}
