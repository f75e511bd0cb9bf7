/*
 * Declares a string-keyed repository of fuel policy specifications whose one added call lists them
 * all. IIMStandardFuelPolciyManager returns this repository for a location.
 */
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASMediator;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces.Repository_Interfaces
{
    public interface IMStandardFuelPolicyRepository : IMGenericRepository<string, IEFuelPolicySpecification>
    {
        IEnumerable<IEFuelPolicySpecification> GetFuelPolicySpecifications();
    }
}
