/*
 * Profile that adds only an integer ReferencedProfileId to the inherited profile fields.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class ReferencedPerformanceProfile : AircraftPerformanceProfile
    {

        public int ReferencedProfileId { get; set; }

    }
}
