/*
 * Extension method that formats an airport's ICAO, IATA and name into one display line, returning
 * an empty string for a null airport.
 */
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.NavLookup
{
    public static class AirportExtensionMethods
    {
        public static string DisplayName(this IAirport airport)
        {
            if (airport == null)
                return string.Empty;

            return $"Airport ICAO: {airport.Identifier}, Airport IATA: {airport.IATA}, Airport Name: {airport.Name}";
        }
    }
}
