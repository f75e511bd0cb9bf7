/*
 * One envelope vertex: an arm limit as a double and the Weight it applies at.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class AircraftEnvelopePoint : EntityBase
    {
        public double ArmLimit { get; set; }
        public Weight Weight { get; set; }
    }

}
