/*
 * Declares an airport record with ICAO and IATA codes and a name.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEEtopsAirport
    {
        string ICAO { get; set; }
        string IATA { get; set; }
        string Name { get; set; }
    }
}
