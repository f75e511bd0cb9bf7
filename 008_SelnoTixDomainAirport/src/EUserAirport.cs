/*
 * Builds an airport from user-entered values by passing every constructor argument unchanged to
 * EAirport, adding no members of its own.
 */
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.Airport
{
    public class EUserAirport : EAirport
    {        
        public EUserAirport(IPoint point, bool ifr, string longestRunwayLength, AirportTypeEnum airportType, string airportElevation, bool isAirportOfEntry, string iata)
            : base(point, ifr, longestRunwayLength, airportType, airportElevation, isAirportOfEntry, iata)
        {
        }
    }
}
