/*
 * Aircraft repository built on MGenericRepository that reads through the adapter given at
 * construction. Its lookups rewrap ASAircraftAdapterException as ASAircraftDataLoadException with
 * a fixed message, so callers catch one type for load failures, and other exception types pass
 * through unchanged.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;

namespace SelnoTix.Domain.Aircraft
{
    public class MAircraftRepository : MGenericRepository<string, IEAircraft>, IMAircraftRepository
    {
        public MAircraftRepository(IMGenericAdapter<string, IEAircraft> adapter):
            base(adapter)
        {

        }

        public IEAircraft GetAircraft(string name)
        {
            try
            {
                return GetData(name);
            }
            catch(ASAircraftAdapterException e)
            {
                throw new ASAircraftDataLoadException("Error loading aircraft data", e);
            }
        }

        public ICollection<IEAircraft> SearchForAircraft(string searchString)
        {
            try
            {
                // Matches an aircraft when its Name contains the search string, case-sensitively,
                // so an empty search string matches every aircraft in data.
                return data.Where(aircraft => aircraft.Value.Name.Contains(searchString)).Select(aircraft => aircraft.Value).ToList();

            }
            catch(ASAircraftAdapterException e)
            {
                throw new ASAircraftDataLoadException("Error loading aircraft data", e);
            }
        }

        public ICollection<IEAircraft> GetAllAircrafts()
        {
            try
            {
                return GetAllData();
            }
            catch (ASAircraftAdapterException e)
            {
                throw new ASAircraftDataLoadException("Error loading aircraft data", e);
            }
        }

        public IEnumerator GetEnumerator()
        {
            try
            {
                return GetAllData().GetEnumerator();
            }
            catch (ASAircraftAdapterException e)
            {
                throw new ASAircraftDataLoadException("Error loading aircraft data", e);
            }
        }

        /// <summary>
        /// Compares tail numbers ignoring case under the current culture and returns null when none
        /// match. It goes through GetAllAircrafts, so a load failure surfaces here as
        /// ASAircraftDataLoadException.
        /// </summary>
        public IEAircraft GetAircraftByTailNumber(string p)
        {
            return GetAllAircrafts().Where(ac => ac.TailNumber.Equals(p, StringComparison.CurrentCultureIgnoreCase)).FirstOrDefault();
                
        }
    }
}
