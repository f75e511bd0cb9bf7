/*
 * Keeps border data sets in insertion order and picks the one to use for a given moment. Add
 * rejects null, unnamed and case-insensitively duplicate sets, stores each set under its position
 * number and files that number under its ValidFrom, ValidTo and creation dates in sorted maps.
 * Selection uses the sorted maps when every set starts after, or ends before, the moment, and
 * otherwise scans all sets for an active one or the nearest inactive one, with ties going to the
 * later creation date.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.Configurations.Entity.Settings.Install_meta_data
{
    internal class EBorderDataSets : IBorderDataSets
    {
        /// <summary>
        /// Key is the position at which the set was added (0, 1, 2 and so on), taken from Count; no
        /// member here removes entries, so keys stay contiguous.
        /// </summary>
        private Dictionary<int, IBorderDataSet> m_DataSet;
        private Dictionary<string, int> m_NameIndex;
        /// <summary>
        /// Sorted by date, each entry listing the keys of every set sharing that date, so First and
        /// Last give the earliest and latest dates.
        /// </summary>
        private SortedDictionary<DateTime, List<int>> m_ValidFromIndex;
        private SortedDictionary<DateTime, List<int>> m_ValidToIndex;
        private SortedDictionary<DateTime, List<int>> m_CreatedIndex;

        public EBorderDataSets() {
            m_DataSet       = new Dictionary<int, IBorderDataSet>();
            m_NameIndex     = new Dictionary<string, int>();
            m_ValidFromIndex = new SortedDictionary<DateTime, List<int>>();
            m_ValidToIndex  = new SortedDictionary<DateTime, List<int>>();
            m_CreatedIndex  = new SortedDictionary<DateTime, List<int>>();
        }

        public void Add(IBorderDataSet dataSet)
        {
            // Both checks run before anything is stored, so a rejected set leaves all maps
            // unchanged; names are compared upper-cased, so "Border" after "BORDER" is refused.
            if (dataSet == null || string.IsNullOrEmpty(dataSet.Name))
            {
                throw new ArgumentNullException();
            }
            if (m_NameIndex.ContainsKey(dataSet.Name.ToUpper()))
            {
                throw new ArgumentException();
            }
            var index = m_DataSet.Count;
            m_DataSet.Add(index, dataSet);
            m_NameIndex.Add(dataSet.Name.ToUpper(), index);
            if (m_ValidFromIndex.ContainsKey(dataSet.ValidFrom))
            {
                m_ValidFromIndex[dataSet.ValidFrom].Add(index);
            }
            else
            {
                var tmpI = new List<int>();
                tmpI.Add(index);
                m_ValidFromIndex.Add(dataSet.ValidFrom, tmpI);
            }
            if (m_ValidToIndex.ContainsKey(dataSet.ValidTo))
            {
                m_ValidToIndex[dataSet.ValidTo].Add(index);
            }
            else
            {
                var tmpI = new List<int>();
                tmpI.Add(index);
                m_ValidToIndex.Add(dataSet.ValidTo, tmpI);
            }
            if (m_CreatedIndex.ContainsKey(dataSet.CreateDate))
            {
                m_CreatedIndex[dataSet.CreateDate].Add(index);
            }
            else
            {
                var tmpI = new List<int>();
                tmpI.Add(index);
                m_CreatedIndex.Add(dataSet.CreateDate, tmpI);
            }
        }

        public IEnumerable<IBorderDataSet> GetAllBorderDataSets()
        {
            return m_DataSet.Values;
        }

        public IBorderDataSet GetMostRecentValidBorderDataSet(DateTime time, bool failIfNoneExists = true)
        {
            // With failIfNoneExists true every outcome without an active set throws
            // ArgumentOutOfRangeException; with it false the nearest set is returned, or null only
            // when nothing was added.
            if (m_DataSet.Count == 0)
            {
                if (failIfNoneExists)
                {
                    throw new ArgumentOutOfRangeException();
                }
                return null;
            }

            // Most common case: all data sets are valid or in the future. Just use the one with the closest valid from
            if (m_ValidFromIndex.First().Key > time)
            {
                // Here even the earliest ValidFrom lies after time, so no set is active yet; the
                // fallback is the newest-created of the sets starting earliest. Sets starting on
                // day 10 and day 20, with time on day 5, give the day 10 group.
                if (failIfNoneExists)
                {
                    throw new ArgumentOutOfRangeException();
                }
                return findNewestBorderDataSet(m_ValidFromIndex.First().Value);
            }
            // All data sets are valid or passed. Just find the one that most recently expired
            else if (m_ValidToIndex.Last().Key < time)
            {
                // Every set has ended before time, so the fallback is the newest-created among
                // those ending last.
                if (failIfNoneExists)
                {
                    throw new ArgumentOutOfRangeException();
                }
                return findNewestBorderDataSet(m_ValidToIndex.Last().Value);
            }

            // Third case. We have to handle the case where there some expired, active (valid) and/or
            // future data sets present. First priority is to use an active dataset. If there are more
            // than one, use the newest one. Second priority is the newest expired or future
            // dataset with the closest 'expired'/'valid' date (whatever is nearest)
            var activeIndex = -1;
            var activeDifference = new TimeSpan();
            var activeIndexList = new List<int>();
            foreach (var p in m_DataSet)
            {
                if (p.Value.ValidFrom <= time && p.Value.ValidTo >= time)
                {
                    activeIndexList.Add(p.Key);
                    // Use a valid data set
                    if (activeIndexList.Count == 1 || m_DataSet[activeIndex].CreateDate < m_DataSet[p.Key].CreateDate)
                    {
                        // The first active set replaces any inactive candidate picked earlier,
                        // since the Count check ignores activeIndex; a later active one wins only
                        // with a strictly later CreateDate. Distance zero can't be beaten, as
                        // inactive distances are always positive.
                        activeIndex = p.Key;
                        activeDifference = new TimeSpan(0);
                    }
                }
                else
                {
                    if (activeIndex == -1)
                    {
                        activeIndex = p.Key;
                        // A set not active at time either starts after it or ended before it, so
                        // the distance is measured to its nearer edge.
                        if (p.Value.ValidFrom > time)
                        {
                            activeDifference = p.Value.ValidFrom - time;
                        }
                        else
                        {
                            activeDifference = time - p.Value.ValidTo;
                        }
                    }
                    else
                    {
                        var newDif = new TimeSpan();
                        if (p.Value.ValidFrom > time)
                        {
                            newDif = p.Value.ValidFrom - time;
                        }
                        else
                        {
                            newDif = time - p.Value.ValidTo;
                        }

                        // Strict comparison keeps the set met first on equal distances. Sets
                        // covering days 1 to 5 and 10 to 15, with time on day 7, measure 2 and 3
                        // days, so the first one wins.
                        if (newDif < activeDifference)
                        {
                            activeDifference = newDif;
                            activeIndex = p.Key;
                        }
                    }
                }
            }

            if ((failIfNoneExists && activeIndexList.Count == 0) || activeIndex == -1)
            {
                throw new ArgumentOutOfRangeException();
            }
            return m_DataSet[activeIndex];
        }

        /// <summary>
        /// Scans from the second entry and keeps the strictly newest CreateDate, so on ties the
        /// earliest listed wins; an empty list falls back to key 0.
        /// </summary>
        protected virtual IBorderDataSet findNewestBorderDataSet(List<int> indexList)
        {
            var newestItemIdx = indexList.Count > 0 ? indexList[0] : 0;
            var currIdx = 1;
            while (currIdx < indexList.Count)
            {
                if (m_DataSet[indexList[currIdx]].CreateDate > m_DataSet[newestItemIdx].CreateDate)
                {
                    newestItemIdx = indexList[currIdx];
                }
                currIdx++;
            }
            return m_DataSet[newestItemIdx];
        }

        public IEnumerable<IBorderDataSet> GetAllValidBorderDataSets(DateTime time)
        {
            var ret = new List<IBorderDataSet>();
            foreach (var dataSet in m_DataSet)
            {
                if (dataSet.Value.ValidFrom <= time && dataSet.Value.ValidTo >= time)
                {
                    ret.Add(dataSet.Value);
                }
            }
            return ret;
        }
    }
}
