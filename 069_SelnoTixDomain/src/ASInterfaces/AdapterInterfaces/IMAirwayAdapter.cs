/*
 * Reads airways: all of them, those matching a search text, those common to two named airways, and
 * one airway's nodes by numeric id.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.AdapterInterfaces
{
    public interface IMAirwayAdapter
    {
        List<IEAirway> GetAllAirways();
        
        List<IEAirway> GetAirwaysBySearch(string search);
        
        List<IEAirway> GetCommonAirways(string fromAirway, string toAirway);

        List<IEAirwayNode> GetAirwayNodesByAirwayId(int id);
    }
}
