/*
 * Climb profile base; KnownType registers its discrete and biased subtypes for serialization.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    [KnownType(typeof(DiscreteClimbProfile))]
    [KnownType(typeof(BiasedClimbPerformanceProfile))]
    public class ClimbProfile : AircraftPerformanceProfile
    {
    }
}
