using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Controller.FlightDataController
{
    /// <summary>
    /// Stands in for the standard fuel policies when they could not be loaded: it matches no
    /// policy, so the flight keeps the one it has.
    /// </summary>
    public class ENoOpFuelPolicyMatcher : IEFuelPolicyMatcher
    {
        public EFuelPolicy GetFuelPolicyFor(IEFlightSpecification flightSpec)
        {
            return null;
        }
    }
}
