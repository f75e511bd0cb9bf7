/*
 * Declares an int-keyed repository of navigation items. It lists all items, fetches one by key, or
 * searches by identifier or by a generic string.
 */
using ASInterfaces.ManagerInterfaces;
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.Entity_Interfaces;
using SelnoTix.Domain.ASMediator;

namespace SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces
{
    public interface IMNAVRepository : IMGenericRepository<int, INAVBase>
    {
        ICollection<INAVBase> GetAllNAV();
        /// <summary>
        /// Returns a collection, so more than one item may match a single identifier.
        /// </summary>
        ICollection<INAVBase> GetNAVByIdentifier(string identifier);
        ICollection<INAVBase> GetNAVItemsByGenericSearch(string searchString);
        INAVBase GetNAV(int key);
    }

}
