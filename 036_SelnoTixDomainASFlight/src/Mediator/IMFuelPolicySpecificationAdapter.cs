using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    /// <summary>
    /// Source of the standard fuel policies (stdfuel.csv) that the standard fuel policy repository reads.
    /// </summary>
    public interface IMFuelPolicySpecificationAdapter : IMGenericAdapter<string, IEFuelPolicySpecification>
    {
    }
}
