/*
 * Checks an ICAO airport identifier by length alone: null or empty fails, and any four-character
 * string passes, e.g. "ab12" counts as valid.
 */
namespace SelnoTix.Domain.Airport
{
    public class AirportIdentifierValidation
    {
        public static bool IsAirportIdentifierValid(string airportICAOIdentifier)
        {
            if (string.IsNullOrEmpty(airportICAOIdentifier))
            {
                return false;
            }
            else
            {
                return (4 == airportICAOIdentifier.Length);
            }
        }
    }
}
