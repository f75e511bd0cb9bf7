/*
 * Descent profile base; KnownType registers its discrete and biased subtypes for serialization.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    [KnownType(typeof(DiscreteDescendProfile))]
    [KnownType(typeof(BiasedDescentProfile))]
    public class DescendProfile : AircraftPerformanceProfile
    {
    }
}
