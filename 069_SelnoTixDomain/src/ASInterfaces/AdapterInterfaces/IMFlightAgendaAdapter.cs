/*
 * Reads flight agendas keyed by string through the generic adapter, and adds Save for a single
 * agenda.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASInterfaces.AdapterInterfaces
{
    public interface IMFlightAgendaAdapter : IMGenericAdapter<string, IEFlightAgenda>
    {
        void Save(IEFlightAgenda flightAgenda);
    }
}
