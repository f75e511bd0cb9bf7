using System.Text.RegularExpressions;

namespace SelnoTix.Utility.ASAviationCodes.IATA
{
    /// <summary>IATA location identifier of an airport: three letters, e.g. AMS.</summary>
    public static class AirportIATACode
    {
        public static bool VerifyIATACode(string code)
            => code != null && Regex.IsMatch(code, "^[A-Z]{3}$");
    }
}
