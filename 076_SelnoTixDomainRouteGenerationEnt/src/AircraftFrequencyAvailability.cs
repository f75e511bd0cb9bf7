/*
 * Three flags for ELT, UHF and VHF availability, each false unless set.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class AircraftFrequencyAvailability : EntityBase
    {
        public bool ELT { get; set; }
        public bool UHF { get; set; }
        public bool VHF { get; set; }
    }
}
