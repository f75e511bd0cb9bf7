/*
 * Builds display labels for the crossing from one national airspace into another, using
 * "International" as the name of the area outside any country.
 */
using SelnoTix.Domain.BorderIntersection.Entity;

namespace SelnoTix.Domain.BorderIntersection.Managers.Common
{
    public static class Utility
    {
        public static string GetCountryISOIntersection(NationalAirspace exitArea, NationalAirspace entryArea)
        {
            // Leaving international airspace for an area with code FR gives "Enter  FR", with two
            // spaces.
            if(exitArea.Name == "International")
            {
                return "Enter  " + entryArea.CountryCode;
            }
            if(entryArea.Name == "International")
            {
                return "Exit  " + exitArea.CountryCode;
            }
            // Between two countries the result is, for example, "DE - FR".
            return exitArea.CountryCode + " - " + entryArea.CountryCode;
        }

        public static string GetCountryNameIntersection(NationalAirspace exitArea, NationalAirspace entryArea)
        {
            return GetAreaName(exitArea) + " - " + GetAreaName(entryArea);
        }

        public static string GetAreaName(NationalAirspace area)
        {
            // A null or empty name shows as "Unknown".
            if (!string.IsNullOrEmpty(area.Name))
            {
                return area.Name;
            }

            return "Unknown";
        }
    }
}
