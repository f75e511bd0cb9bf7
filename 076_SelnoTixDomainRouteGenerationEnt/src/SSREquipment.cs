/*
 * Surveillance equipment: ADS capabilities, Mode S capabilities, and Mode A and Mode A/C flags.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class SSREquipment : EntityBase
    {
        public ADSCapabilities ADSCapabilities { get; set; }
        public bool ModeA { get; set; }
        public bool ModeAC { get; set; }
        public ModeSCapabilities ModeS { get; set; }

    }
}
