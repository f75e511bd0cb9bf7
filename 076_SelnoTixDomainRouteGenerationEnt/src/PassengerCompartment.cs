/*
 * Passenger unit with its maximum passenger count as an int.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class PassengerCompartment : AircraftStructureUnit
    {
        public int MaxNumberOfPassengers { get; set; }
    }
}
