/*
 * Airport adapter over string-keyed IAirport data, adding lookups by code and by name.
 */
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using System.Collections.Generic;

namespace SelnoTix.Domain.Airport
{
    public interface IMAirportDataAdapter : IMGenericAdapter<string, IAirport>
    {
        IAirport GetAirportByICAO(string ICAO);
        IAirport GetAirportByExactName(string Name);
        IAirport GetAirportByIATA(string IATA);
        /// <summary>
        /// Name search returns a list that can hold several matches, while the exact-name lookup
        /// returns one airport.
        /// </summary>
        List<IAirport> GetAirportByNameSearch(string name);
        ICollection<IAirport> GetAllAirports();
    }
}
