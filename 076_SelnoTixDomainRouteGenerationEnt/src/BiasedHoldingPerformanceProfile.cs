/*
 * Holding profile with only a fuel deviation and a ReferencedProfile integer.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class BiasedHoldingPerformanceProfile : HoldingProfile
    {
        public int FuelDeviation { get; set; }
        public int ReferencedProfile { get; set; }
    }
}
