/*
 * For a flight specification, returns either all matching emails or a single one.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System.Collections.Generic;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IMEmailManager : IUserSpecificManager
    {
        IEnumerable<IEEmail> GetEmails(IEFlightSpecification flightSpec);

        IEEmail GetEmail(IEFlightSpecification flightSpec);
    }
}
