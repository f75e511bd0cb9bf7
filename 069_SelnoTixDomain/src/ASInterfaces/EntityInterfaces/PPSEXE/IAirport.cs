/*
 * A minimal airport keyed by an ICAO string, and an ETOP variant that adds Close and Open strings.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE
{
    public interface IAirport
    {
        string ICAO { get; set; }
    }

    public interface IETOPAirport:IAirport
    {
        string Close { get; set; }
        string Open { get; set; }
    }
}
