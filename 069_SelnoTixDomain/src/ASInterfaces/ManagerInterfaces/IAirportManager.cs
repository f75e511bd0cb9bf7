/*
 * Airport lookup contract: it returns every airport, or one airport found by IATA code, ICAO
 * identifier or name.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using System.Collections.Generic;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IAirportManager
    {
        IEnumerable<IAirport> GetAllAirports();
        IAirport GetAirportByIATA(string airportIATACode);
        IAirport GetAirportByICAO(string airportICAOIdentifier);
        IAirport GetAirportByName(string airportName);
    }
}
