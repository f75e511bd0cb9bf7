/*
 * Recalculates a flight specification, with a flag for keeping adjusted values.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IMMelManager : IUserSpecificManager
    {
        void Recalculate(IEFlightSpecification iFlightSpec, bool keepAdjusted);
    }
}
