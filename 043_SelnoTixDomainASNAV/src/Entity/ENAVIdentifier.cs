using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASAviationCodes.ICAO;

namespace SelnoTix.Domain.ASNAV.Entity
{
    /// <summary>
    /// Identifies a navaid or fix: its number in the data set, its name, code and FIR.
    /// </summary>
    public class ENAVIdentifier : INAVIdentifier
    {
        public int Number { get; set; }
        public string NAVName { get; set; }
        public ICAONAVId NAVId { get; set; }
        public ICAOFir ICAOFirIdentifier { get; set; }
        public string ICAO { get; set; }
    }
}
