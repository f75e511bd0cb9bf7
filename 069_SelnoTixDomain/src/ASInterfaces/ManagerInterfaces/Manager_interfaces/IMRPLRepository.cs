/*
 * Declares a string-keyed repository of RPL items whose one added call returns all data for a
 * given path.
 */
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASMediator;
using ASInterfaces.ManagerInterfaces;

namespace SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces
{
    public interface IMRPLRepository : IMGenericRepository<string, IERPLItem>
    {
        IEnumerable<IERPLItem> GetAllData(string path);
    }
}
