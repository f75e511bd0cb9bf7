/*
 * Declares a string-keyed crew repository that lists every crew member or fetches one by crew
 * member ID.
 */
using System.Collections.Generic;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Domain.Crew.Entity;

namespace SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces
{
    public interface IMCrewRepository : IMGenericRepository<string, ICrewMember>
    {
        IEnumerable<ICrewMember> GetAllCrewMembers();
        ICrewMember GetCrewMember(string crewMemberID);
    }
}
