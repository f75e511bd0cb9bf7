/*
 * Composite counterpart of MCrewRepository, giving the same crew-named accessors on
 * MGenericCompositeRepository; MCrewManager creates it as its composite repository type.
 */
using SelnoTix.Domain.Crew.Entity;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASMediator;
using System.Collections;
using System.Collections.Generic;

namespace SelnoTix.Domain.Crew.Mediator
{
    public class MCompositeCrewRepository :
        MGenericCompositeRepository<string, ICrewMember>, 
        IMCrewRepository
    {
        public IEnumerable<ICrewMember> GetAllCrewMembers()
        {
            return this.GetAllData();
        }

        public ICrewMember GetCrewMember(string crewMemberID)
        {
            return this.GetData(crewMemberID);
        }

        public IEnumerator GetEnumerator()
        {
            // Each enumeration starts from a new GetAllData call.
            return this.GetAllData().GetEnumerator();
        }
    }
}
