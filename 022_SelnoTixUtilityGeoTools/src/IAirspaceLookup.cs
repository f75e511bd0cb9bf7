/*
 * Contract for a source that hands back all known areas as a list.
 */
using System.Collections.Generic;

namespace SelnoTix.Utility.GeoTools
{
    public interface IAirspaceLookup
    {
        IList<IArea> GetAllAreas();
    }
}
