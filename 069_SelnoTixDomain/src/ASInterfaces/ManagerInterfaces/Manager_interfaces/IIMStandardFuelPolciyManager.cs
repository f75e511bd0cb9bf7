/*
 * Declares a per-user manager that returns the standard fuel policy repository for a location.
 * That repository lists the fuel policy specifications.
 */
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces.Repository_Interfaces;

namespace SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces
{
    public interface IIMStandardFuelPolciyManager : IUserSpecificManager
    {
        IMStandardFuelPolicyRepository GetRepository(ILocation location);
    }
}
