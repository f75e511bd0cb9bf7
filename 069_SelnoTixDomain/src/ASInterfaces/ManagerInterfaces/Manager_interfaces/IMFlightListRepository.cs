/*
 * Declares a string-keyed flight list repository. Its one added call uploads a batch of flight
 * list specifications together with a ppsName argument.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASMediator;
using ASInterfaces.ManagerInterfaces;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces
{
    public interface IMFlightListRepository : IMGenericRepository<string, IEFlightListSpecification>
    {
        void UploadToFlightList(IEnumerable<IEFlightListSpecification> flights, string ppsName);
    }
}
