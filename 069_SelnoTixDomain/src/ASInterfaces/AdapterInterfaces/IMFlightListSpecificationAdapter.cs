/*
 * Reads flight list specifications keyed by string, and uploads a sequence of them under a given
 * name.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.AdapterInterfaces
{
    public interface IMFlightListSpecificationAdapter : IMGenericAdapter<string, IEFlightListSpecification>
    {
        void UploadFlightList(IEnumerable<IEFlightListSpecification> flights, string ppsName);
    }
}
