/*
 * Decides from their one- or two-letter prefix whether ICAO airport codes fall in a EUROCONTROL
 * region; the list method skips null or empty entries and stops at the first code that
 * IsEUROCONTROLAirport accepts.
 */
using SelnoTix.Utility.ASUnits;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASFlight.ExtensionMethods
{
    public static class AirportExtensionMethods
    {
        /// <summary>
        /// An empty list returns false; a null list throws when the foreach starts.
        /// </summary>
        public static bool IsAnyEUROCONTROLAirport(this List<string> airportICAOCodes)
        {
            foreach (string airportICAO in airportICAOCodes)
            {
                if (!string.IsNullOrEmpty(airportICAO))
                {
                    if (IsEUROCONTROLAirport(airportICAO))
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        public static bool IsEUROCONTROLAirport(string ICAOCode)
        {
            bool result = false;
            // Matching is case-sensitive, so lowercase codes return false; null throws, an empty
            // string throws on Substring(0, 1), and a one-letter code starting B, U or G throws on
            // Substring(0, 2).
            switch (ICAOCode.Substring(0, 1))
            {
                case "B":
                    string icaocode = ICAOCode.Substring(0, 2);
                    if (icaocode != "BI" && icaocode != "BG")
                    {
                        result = true;
                    }
                    break;
                case "E":  //Scandinavia & Baltics
                    result = true;
                    break;
                case "L": // Portugal, Spain, Italy, Greece, Malta, Cyprus, Switzerland, Austria, Hungary, North Macedonia, Turkey
                    result = true;
                    break;
                case "U":
                    if (ICAOCode.Substring(0, 2) == "UM" || ICAOCode.Substring(0, 2) == "UK")
                    {
                        result = true;
                    }
                    break;
                case "G":
                    if (ICAOCode.Substring(0, 2) == "GM")
                    {
                        result = true;
                    }
                    break;
                default:
                    result = false;
                    break;
            }
            return result;
        }
    }
}
