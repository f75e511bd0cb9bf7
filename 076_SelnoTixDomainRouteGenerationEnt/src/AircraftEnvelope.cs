/*
 * The envelope is an array of points, and each point pairs a weight with an arm limit.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class AircraftEnvelope : EntityBase
    {
        public AircraftEnvelopePoint[] EnvelopePoints { get; set; }

    }
}
