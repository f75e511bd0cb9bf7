/*
 * Exposes the aircraft repository interface over MGenericCompositeRepository by forwarding each
 * lookup to the composite base: by name, all items, search by string, tail number and enumeration.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;

namespace SelnoTix.Domain.Aircraft
{
    public class MCompositeAircraftRepository : MGenericCompositeRepository<string, IEAircraft>, IMAircraftRepository
    {
        public IEAircraft GetAircraft(string name)
        {
            return GetData(name);
        }

        public ICollection<IEAircraft> GetAllAircrafts()
        {
            return GetAllData();
        }

        public ICollection<IEAircraft> SearchForAircraft(string searchString)
        {
            return CombineResults(searchString);
        }

        protected override bool HasPrimaryKeyPrecedence(IEAircraft dataObj)
        {
            throw new NotImplementedException();
        }

        public IEAircraft GetAircraftByTailNumber(string p)
        {
            // The member name goes to the base as a plain string, which the compiler does not
            // check against any method, so it has to be kept in step with the name by hand.
            return FindFirstFromMethod("GetAircraftByTailNumber", p);
        }

        public IEnumerator GetEnumerator()
        {
            return GetAllData().GetEnumerator();
        }
    }
}
