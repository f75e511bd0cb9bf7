/*
 * Declares a per-user manager that returns a crew repository for a location and can be cleaned.
 */
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces
{
    public interface ICrewManager : IUserSpecificManager
    {
        IMCrewRepository GetRepository(ILocation location);
        void Clean();
    }
}
