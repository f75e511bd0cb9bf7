/*
 * Reads items keyed by string, and adds an overload of GetAllData that takes a path.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.AdapterInterfaces
{
    public interface IMRPLAdapter : IMGenericAdapter<string, IERPLItem>
    {
        IEnumerable<IERPLItem> GetAllData(string path);
    }
}
