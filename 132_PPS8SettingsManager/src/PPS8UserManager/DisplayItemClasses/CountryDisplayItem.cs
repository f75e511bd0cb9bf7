/*
 * Holds a country's code and name and joins them as "code - name" for display.
 */
namespace PPS8UserManager.DisplayItemClasses
{
    public class CountryDisplayItem
    {
        public string ISO3ICAO { get; set; }

        public string Name { get; set; }

        public string CombinedName
        {
            get
            {
                return ISO3ICAO + " - " + Name;
            }
        }
    }
}
