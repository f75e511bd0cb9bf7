/*
 * Crew repository over a single IMCrewAdapter, exposing the base class's GetAllData and GetData
 * under crew names and as a non-generic enumeration.
 */
using SelnoTix.Domain.Crew.Entity;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASMediator;
using SelnoTix.NavigationDatabase.Interfaces;
using System.Collections;
using System.Collections.Generic;


namespace SelnoTix.Domain.Crew
{
    public class MCrewRepository : MGenericRepository<string, ICrewMember>, IMCrewRepository
    {
        public MCrewRepository(
            IMCrewAdapter adapter) :
            base(adapter)
        {
            
        }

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
            // Each call gets a fresh enumerator over a new GetAllData result.
            return this.GetAllData().GetEnumerator();
        }
    }
}
