/*
 * Cruise profile base. KnownType registers the discrete, ETOPS and biased cruise subtypes, so they
 * can be serialized through this type.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    [KnownType(typeof(DiscreteCruiseProfile))]
    [KnownType(typeof(ETOPSCruiseProfile))]
    [KnownType(typeof(BiasedCruisePerformanceProfile))]
    public class CruiseProfile : AircraftPerformanceProfile
    {

    }
}
