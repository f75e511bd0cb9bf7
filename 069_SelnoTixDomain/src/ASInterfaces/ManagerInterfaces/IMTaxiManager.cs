/*
 * Has a single member, Recalculate, which takes a flight specification.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IMTaxiManager : IUserSpecificManager
    {
        void Recalculate(IEFlightSpecification flightSpec);
    }
}
