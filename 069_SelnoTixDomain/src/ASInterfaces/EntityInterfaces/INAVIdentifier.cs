/*
 * Identifies a navaid by number, name, ICAO NAV id, FIR and ICAO string, all settable.
 */
using SelnoTix.Utility.ASAviationCodes.ICAO;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface INAVIdentifier
    {
        int Number { get; set; }

        string NAVName { get; set; }

        ICAONAVId NAVId { get; set; }

        ICAOFir ICAOFirIdentifier { get; set; }

        string ICAO { get; set; }
    }
}
