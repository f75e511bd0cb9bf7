/*
 * Immutable record of a flight information region: its code, whether it is oceanic, and the code
 * and name of its country.
 */
namespace SelnoTix.OverflightCost.Core
{
    public class FirEntry
    {
        public FirEntry(string code, bool isOceanic, string countryCode, string countryName)
        {
            Code = code;
            IsOceanic = isOceanic;
            CountryCode = countryCode;
            CountryName = countryName;
        }

        public string Code { get; private set; }

        public bool IsOceanic { get; private set; }

        public string CountryCode { get; private set; }

        public string CountryName { get; private set; }
    }
}
