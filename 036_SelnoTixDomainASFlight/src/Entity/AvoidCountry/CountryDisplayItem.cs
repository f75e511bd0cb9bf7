/*
 * Carries a Name and an ISO3ICAO string for ICountryDisplayItem users; both can be set only within
 * this assembly.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASFlight.Entity.AvoidCountry
{
    public class CountryDisplayItem : ICountryDisplayItem
    {
        public string ISO3ICAO { get; internal set; }

        public string Name { get; internal set; }
    }
}
