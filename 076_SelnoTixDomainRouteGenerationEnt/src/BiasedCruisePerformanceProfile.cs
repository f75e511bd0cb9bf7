/*
 * Cruise profile that stores integer fuel and speed deviations together with a ReferencedProfile
 * integer.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class BiasedCruisePerformanceProfile : CruiseProfile
    {
        public int FuelDeviation { get; set; }
        public int ReferencedProfile { get; set; }
        public int SpeedDeviation { get; set; }
    }
}
