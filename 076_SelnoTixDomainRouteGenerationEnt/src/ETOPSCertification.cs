/*
 * ETOPS certification values: approach fuel, emergency flight distance and emergency flight time.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class ETOPSCertification : AircraftCertification
    {
        public Weight ETOPSApproachFuel { get; set; }
        public Length EmergencyFlightDistance { get; set; }
        public Time EmergencyFlightTime { get; set; }

    }
}
