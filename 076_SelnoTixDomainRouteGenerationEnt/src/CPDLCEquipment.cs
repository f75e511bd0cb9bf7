/*
 * Seven separate CPDLC equipment flags, one for each link type named in a property. Any
 * combination may be set, and all start false.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class CPDLCEquipment : EntityBase
    {
        public bool ATNVDLMode2 { get; set; }
        public bool FANS1AHFDL { get; set; }
        public bool FANS1ASATCOMINMARSAT { get; set; }
        public bool FANS1ASATCOMIRDIUM { get; set; }
        public bool FANS1ASATCOMMTSAT { get; set; }
        public bool FANS1AVDLMode2 { get; set; }
        public bool FANS1AVDLModeA { get; set; }
    }
}
