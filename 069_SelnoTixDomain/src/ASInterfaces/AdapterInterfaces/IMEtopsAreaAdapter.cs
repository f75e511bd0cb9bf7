/*
 * Manages named areas and their airports: list, add, rename and delete areas, replace an area's
 * airports by ICAO code, and read those airports back.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.AdapterInterfaces
{
    public interface IMEtopsAreaAdapter
    {
        string[] GetAreaNames();

        bool RenameArea(string oldName, string newName);

        bool DeleteArea(string name);

        bool AddArea(string name);

        bool UpdateAreaAirports(string areaName, string[] airportIcaoCodes);

        IEnumerable<IEEtopsAirport> GetEtopsAirports(string areaName);
    }
}
