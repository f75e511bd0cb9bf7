/*
 * Contract that picks the EFuelPolicy that applies to a given flight specification.
 */
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASFlight
{
    public interface IEFuelPolicyMatcher
    {
        EFuelPolicy GetFuelPolicyFor(IEFlightSpecification flightSpec);
    }
}
