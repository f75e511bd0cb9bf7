/*
 * Answers lookups over the int-keyed RADFLLimitSet dictionary of a wrapped ERADFLLimitSet.
 * GetLowestRADFLLimit keeps entries whose slash-delimited DepList and DestList both cover the
 * flight: by airport identifier, by a one- or two-character prefix of it, by FIR identifier, or by
 * "ALL". It then orders the kept entries by flight level and returns the first. ContainsKey checks
 * for a null set or dictionary, and GetData and both ContainsValue overloads go through it.
 */
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASInterfaces.Entity_Interfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Domain.ASNAV.Entity;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASNAV.Mediator
{
    public class MRADFLLimitRepository : IMRADFLLimitRepository, IMGenericRepository<int, IRADFLLimit>, IEnumerable<IRADFLLimit>, IEnumerable
    {
        private ERADFLLimitSet m_RADFLLimitSet;

        public MRADFLLimitRepository(ERADFLLimitSet radFLLimitSet)
        {
            this.m_RADFLLimitSet = radFLLimitSet;
        }

        #region Implementation of IMRADFLLimitRepository

        public ICollection<IRADFLLimit> GetAllRADFLLimit()
        {
            // Yields null when no set was supplied, as GetAllData does.
            return GetAllData();
        }

        public IRADFLLimit GetRADFLLimit(int key)
        {
            // Scans every value for a matching Id instead of indexing the dictionary, and gives
            // null when none matches.
            return (from radFLLimit in GetAllRADFLLimit()
                    where radFLLimit.Id == key
                    select radFLLimit).AsParallel().FirstOrDefault();
        }

        public IRADFLLimit GetLowestRADFLLimit(
            IAirport departureAirport, IEAirspace departureFIR, IAirport destinationAirport, IEAirspace destinationFIR)
        {
            IRADFLLimit result = null;
            // Any missing airport or FIR makes the result null rather than matching only on the
            // parts that are given.
            if (departureAirport == null ||
                departureFIR == null ||
                destinationAirport == null ||
                destinationFIR == null)
            {
                return result;
            }

            var adep = departureAirport.Identifier;
            var dest = destinationAirport.Identifier;

            // Both the departure and the destination condition must hold. For example, departure
            // "EDDF" is accepted by a DepList "/ED/LOWW/" through its two-character prefix "ED".
            result = (from flLimit in GetAllRADFLLimit()
                      where (IsAnyMatch(flLimit.DepList, adep) ||
                             IsMatch(flLimit.DepList, departureFIR.AirspaceIdentifier) ||
                             IsMatch(flLimit.DepList, "ALL")) &&
                            (IsAnyMatch(flLimit.DestList, dest) ||
                             IsMatch(flLimit.DestList, destinationFIR.AirspaceIdentifier) || IsMatch(flLimit.DestList, "ALL"))
                      orderby flLimit.Flightlevel.Level
                      select flLimit).AsParallel().AsOrdered().FirstOrDefault();
            return result;
        }

        private bool IsAnyMatch(string icaoList, string icaoCode)
        {
            // Code "EDDF" is looked up as "/E/", "/ED/" and then "/EDDF/", using ordinal and so
            // case-sensitive comparison. Each list entry needs a slash on both sides to be found.
            return icaoList.IndexOf($"/{icaoCode.Substring(0, 1)}/", System.StringComparison.Ordinal) >= 0 ||
                   icaoList.IndexOf($"/{icaoCode.Substring(0, 2)}/", System.StringComparison.Ordinal) >= 0 ||
                   IsMatch(icaoList, icaoCode);
        }

        private static bool IsMatch(string icaoList, string icaoCode)
        {
            return icaoList.IndexOf($"/{icaoCode}/", System.StringComparison.Ordinal) >= 0;
        }
        #endregion

        #region IMGenericRepository implementation

        public IRADFLLimit GetData(int key)
        {
            // A missing key returns null instead of reaching the dictionary indexer.
            if (ContainsKey(key) == false)
            {
                return null;
            }

            return m_RADFLLimitSet.RADFLLimitSet[key];
        }
        #endregion

        #region IMRepository implementation


        /// <summary>
        /// Checks if Repo contains given objects Id
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public bool ContainsKey(int key)
        {
            if (m_RADFLLimitSet == null || m_RADFLLimitSet.RADFLLimitSet == null)
            {
                return false;
            }

            return m_RADFLLimitSet.RADFLLimitSet.ContainsKey(key);
        }

        public bool ContainsValue(ERADFLLimit value)
        {
            // Ids of zero or below count as absent without any lookup.
            if (value == null || value.Id <= 0)
            {
                return false;
            }

            return ContainsKey(value.Id);
        }
        #endregion

        #region Implementation of IMGenericRepository

        public ICollection<IRADFLLimit> GetAllData()
        {
            if (m_RADFLLimitSet == null)
            {
                return null;
            }

            // Returns the dictionary's Values collection itself, not a copy made here.
            return m_RADFLLimitSet.RADFLLimitSet.Values;
        }

        #endregion

        #region IEnumerable implementation

        public IEnumerator<IRADFLLimit> GetEnumerator()
        {
            // Enumeration goes through GetAllData and so over the same Values collection.
            return GetAllData().GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetAllData().GetEnumerator();
        }

        #endregion

        #region Explicit implementation of IMRADFLLimitRepository

        ICollection<IRADFLLimit> IMRADFLLimitRepository.GetAllRADFLLimit()
        {
            // Callers using the interface type reach this body, which reads Values directly rather
            // than through GetAllData.
            return this.m_RADFLLimitSet.RADFLLimitSet.Values;
        }
        #endregion

        #region IMGenericRepository implementation

        public bool ContainsValue(IRADFLLimit value)
        {
            if (value == null || value.Id <= 0)
            {
                return false;
            }

            return ContainsKey(value.Id);
        }
        #endregion

        public void Clean()
        {
        }
    }
}
