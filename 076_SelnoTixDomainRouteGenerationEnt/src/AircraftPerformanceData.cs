/*
 * Holds an array of performance profiles, which can mix climb, cruise, descent, holding and
 * referenced subtypes.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class AircraftPerformanceData : EntityBase
    {
        public AircraftPerformanceProfile[] PerformanceProfiles { get; set; }
    }
}
