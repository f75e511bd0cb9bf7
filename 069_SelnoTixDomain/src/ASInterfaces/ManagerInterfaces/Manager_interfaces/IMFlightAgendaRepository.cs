/*
 * Declares a string-keyed flight agenda repository that adds a Save call for one agenda.
 */
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASMediator;


namespace SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces
{
    public interface IMFlightAgendaRepository : IMGenericRepository<string, IEFlightAgenda>
    {
        void Save(IEFlightAgenda flightAgenda);
    }
}
