/*
 * Climb profile that stores integer distance, fuel and time deviations together with a
 * ReferencedProfile integer.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class BiasedClimbPerformanceProfile : ClimbProfile
    {
        public int DistanceDeviation { get; set; }
        public int FuelDeviation { get; set; }
        public int ReferencedProfile { get; set; }
        public int TimeDeviation { get; set; }
    }
}
