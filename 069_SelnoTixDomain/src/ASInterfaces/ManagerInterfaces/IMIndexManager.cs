/*
 * User-specific manager that resolves the IEIndex for a given flight specification.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.ManagerInterfaces;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IMIndexManager : IUserSpecificManager, IManager
    {
        IEIndex GetIndex(IEFlightSpecification flightSpec);
    }
}
