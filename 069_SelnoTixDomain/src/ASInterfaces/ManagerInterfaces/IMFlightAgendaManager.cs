/*
 * User-specific manager that hands out two repositories: the flight agenda repository and the RPL
 * repository.
 */
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using ASInterfaces.ManagerInterfaces;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IMFlightAgendaManager : IUserSpecificManager
    {

        IMFlightAgendaRepository GetFlightAgendaRepository();
        IMRPLRepository GetRPLRepository();
    }
}
