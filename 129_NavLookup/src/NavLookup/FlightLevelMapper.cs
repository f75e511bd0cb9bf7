/*
 * Turns flight-level text into an integer, returning the caller's default for marker words, empty
 * text or unparseable input.
 */
using System;
using System.Text.RegularExpressions;

namespace NavLookup
{
    internal class FlightLevelMapper
    {
        public int GetFlightLevel(string flightLevel, int defaultValue)
        {
            switch (flightLevel)
            {
                case "UNLTD":
                case "UNKNN":
                case "UESTB":
                case "":
                    return defaultValue;
            }

            if (int.TryParse(flightLevel, out int ivalue))
            {
                // Plain numbers are divided by 100 and rounded to even on ties, e.g. "35000" gives
                // 350 and "3450" gives 34.
                return (int)Math.Round((double)ivalue / 100.0);
            }

            // Only "FL" plus one to three digits passes, e.g. "FL350" gives 350, while "FL3500"
            // gives the default.
            if (Regex.IsMatch(flightLevel, @"^FL\d{1,3}$") && int.TryParse(flightLevel.Substring(2), out int value))
            {
                return value;
            }
            else
            {
                return defaultValue;
            }
        }
    }
}
