/*
 * Holds eight separate yes/no ADS capability flags. Nothing ties them together, so any mix can be
 * set, and each reads false until assigned.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class ADSCapabilities : EntityBase
    {
        public bool ADSB1090InOut { get; set; }
        public bool ADSB1090Out { get; set; }
        public bool ADSBUATInOut { get; set; }
        public bool ADSBUATOut { get; set; }
        public bool ADSCATN { get; set; }
        public bool ADSCFANS1A { get; set; }
        public bool ADSVDLMode4Out { get; set; }
        public bool ADSVDLMode4OutIn { get; set; }
    }
}
