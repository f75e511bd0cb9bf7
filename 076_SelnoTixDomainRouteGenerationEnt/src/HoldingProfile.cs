/*
 * Holding profile base; KnownType registers its discrete and biased subtypes for serialization.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    [KnownType(typeof(DiscreteHoldingProfile))]
    [KnownType(typeof(BiasedHoldingPerformanceProfile))]
    public class HoldingProfile : AircraftPerformanceProfile
    {
    }
}
