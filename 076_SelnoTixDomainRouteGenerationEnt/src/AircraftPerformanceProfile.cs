/*
 * Base type of every performance profile. The KnownType list registers all fourteen climb, cruise,
 * descent, holding and referenced subtypes, so a DataContract serializer can read and write any of
 * them where this base type is declared. A new profile subtype that is not added to this list
 * makes serialization through the base type fail with an unknown-type error.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    [KnownType(typeof(CruiseProfile))]
    [KnownType(typeof(DiscreteCruiseProfile))]
    [KnownType(typeof(ETOPSCruiseProfile))]
    [KnownType(typeof(BiasedCruisePerformanceProfile))]
    [KnownType(typeof(ClimbProfile))]
    [KnownType(typeof(DiscreteClimbProfile))]
    [KnownType(typeof(BiasedClimbPerformanceProfile))]
    [KnownType(typeof(DescendProfile))]
    [KnownType(typeof(DiscreteDescendProfile))]
    [KnownType(typeof(BiasedDescentProfile))]
    [KnownType(typeof(HoldingProfile))]
    [KnownType(typeof(DiscreteHoldingProfile))]
    [KnownType(typeof(BiasedHoldingPerformanceProfile))]
    [KnownType(typeof(ReferencedPerformanceProfile))]

    public class AircraftPerformanceProfile : EntityBase
    {
        public int Index { get; set; }
        public AircraftPerformanceProfileIndexType IndexType { get; set; }
        public int ProfileId { get; set; }
        public string ProfileName { get; set; }
    }
}
