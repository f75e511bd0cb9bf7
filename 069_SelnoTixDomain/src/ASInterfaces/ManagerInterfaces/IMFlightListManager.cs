/*
 * User-specific manager whose only member returns the flight list repository.
 */
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using ASInterfaces.ManagerInterfaces;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IMFlightListManager : IUserSpecificManager
    {

        IMFlightListRepository GetFlightListRepository();
    }
}
