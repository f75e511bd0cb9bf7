/*
 * Classifies airspaces by the first letters of their identifier. An identifier starting with E or
 * L, or with UM, UK or GM, counts as a match. A list matches as soon as any one of its airspaces
 * does.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASFlight.ExtensionMethods
{
    public static class FIRExtensionMethods
    {
        public static bool IsAnyEUROCONTROLFir(this List<IEAirspace> firbase)
        {
            // Returns at the first match, so an empty list gives false.
            foreach (IEAirspace airspace in firbase)
            {
                if (IsEUROCONTROLFir(airspace))
                {
                    return true;
                }
            }

            return false;
        }

        public static bool IsEUROCONTROLFir(this IEAirspace fir)
        {
            // A null airspace counts as no match, so null entries in a list are passed over.
            if (fir == null)
            {
                return false;
            }

            string firstLetter = fir.AirspaceIdentifier.Substring(0, 1);
            switch (firstLetter)
            {
                case "E":
                    return true;
                case "L":
                    return true;
                case "U":
                    return fir.AirspaceIdentifier.Substring(0, 2) == "UM" || fir.AirspaceIdentifier.Substring(0, 2) == "UK";
                case "G":
                    return fir.AirspaceIdentifier.Substring(0, 2) == "GM";
                default:
                    return false;
            }
        }
    }
}
