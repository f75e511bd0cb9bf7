/*
 * Describes one point on an ATC route. Its identity, position, FIR, variation, cruise table and
 * type are read-only. Its ATC source, flight level, speed, connection, source and previous and
 * accumulated distances are settable.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASInterfaces.NavLookup
{
    public interface IATCRoutePoint
    {
        string Identifier { get; }
        double Lat { get; }
        double Lon { get; }
        string FIR { get; }
        string Name { get; }
        string MagneticVariation { get; }
        string CruiseTable { get; }
        NavPointType Type { get; }

        string ATCSource { get; set; }

        string FL { get; set; }

        string Speed { get; set; }

        string Connection { get; set; }
        
        double Distance_previous { get; set; }
        
        double Distance_accumulated { get; set; }
        NavPointSource Source { get; set; }
    }
}
