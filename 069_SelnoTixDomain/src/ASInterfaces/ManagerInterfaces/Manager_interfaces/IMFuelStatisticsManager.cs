/*
 * Declares a per-user manager whose one call, Recalculate, takes a flight specification.
 */
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces
{
    public interface IMFuelStatisticsManager : IUserSpecificManager
    {
         void Recalculate(IEFlightSpecification flightspec);
    }
}
