/*
 * Pairs a country's ISO3ICAO code with its name for display.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface ICountryDisplayItem
    {
        string ISO3ICAO { get; }

        string Name { get; }
    }
}
