/*
 * Holds one MEL limitation as text: item number, remarks, limitation and description, all plain
 * strings.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASFlight.Entity.Mel
{
    public class EMelLimitation: IEMelLimitation
    {
        public string MelItemNo { get; set; }
        public string Remarks { get; set; }
        public string Limitation { get; set; }
        public string Description { get; set; }
    }
}
