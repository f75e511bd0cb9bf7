/*
 * Models NAV data sets and chooses which one applies at a given moment. ENAVDataSet fixes its
 * name, validity window, creation date and path when built, while its connection string and
 * reachability fields stay writable. ENAVDataSets stores sets by insertion position with sorted
 * date maps. Before every start or after every end it takes the newest-created set at that edge;
 * otherwise it prefers an active set that CanConnect marks reachable, then any active set, then
 * the nearest inactive one.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASErrorHandling;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.Configurations.Entity.Settings.Install_meta_data
{
    public class ENAVDataSet : INAVDataSet
    {
        private string m_Name;
        private DateTime m_ValidFrom;
        private DateTime m_ValidTo;
        private DateTime m_CreateDate;
        /// <summary>
        /// Filled from the ppsPathLocation argument and exposed read-only as LegacyPath.
        /// </summary>
        private string m_LegacyPath;

        public ENAVDataSet(string name, DateTime validFrom, DateTime validTo, DateTime created, string ppsPathLocation, string connectionString)
        {
            m_Name        = name;
            m_ValidFrom   = validFrom;
            m_ValidTo     = validTo;
            m_CreateDate  = created;
            m_LegacyPath  = ppsPathLocation;
            ConnectionString = connectionString;
        }

        public string Name
        {
            get { return m_Name; }
        }
        public DateTime ValidFrom
        {
            get { return m_ValidFrom; }
        }
        public DateTime ValidTo
        {
            get { return m_ValidTo; }
        }
        public DateTime CreateDate
        {
            get { return m_CreateDate; }
        }
        /// <summary>
        /// Unlike the validity fields, this and the three connection fields below can be changed
        /// after construction.
        /// </summary>
        public string ConnectionString { set; get; }

        public string LegacyPath
        {
            get { return m_LegacyPath; }
        }

        public override string ToString()
        {
            return Name;
        }

        /// <summary>
        /// Starts false; GetAllValidNavDataSetsWithIndexes reads it to prefer reachable sets, and
        /// nothing in this file sets it.
        /// </summary>
        public bool CanConnect { set; get; }
        public DateTime LastConnectTime { set; get; }
        public string LastConnectError { set; get; }
    }

    public class ENAVDataSets : INAVDataSets
    {
        /// <summary>
        /// Keyed by insertion position 0, 1, 2 and so on; the date maps below hold lists of these
        /// keys, with several sets able to share one date.
        /// </summary>
        private Dictionary<int, INAVDataSet> m_DataSets;
        private Dictionary<string, int> m_NameIndex;
        private SortedDictionary<DateTime, List<int>> m_ValidFromIndex;
        private SortedDictionary<DateTime, List<int>> m_ValidToIndex;
        private SortedDictionary<DateTime, List<int>> m_CreatedIndex;

        public ENAVDataSets() {
            m_DataSets      = new Dictionary<int, INAVDataSet>();
            m_NameIndex     = new Dictionary<string, int>();
            m_ValidFromIndex = new SortedDictionary<DateTime, List<int>>();
            m_ValidToIndex  = new SortedDictionary<DateTime, List<int>>();
            m_CreatedIndex  = new SortedDictionary<DateTime, List<int>>();
        }

        public void Add(INAVDataSet dataSet)
        {
            if (dataSet == null || string.IsNullOrEmpty(dataSet.Name))
            {
                throw new ArgumentNullException();
            }
            // Checks run before storing, so a refused set changes nothing; names differing only in
            // case count as duplicates.
            if (m_NameIndex.ContainsKey(dataSet.Name.ToUpper()))
            {
                throw new ArgumentException();
            }
            var index = m_DataSets.Count;
            m_DataSets.Add(index, dataSet);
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

        public IEnumerable<INAVDataSet> GetAllNAVDataSets() {
            return m_DataSets.Values;
        }

        public INAVDataSet GetMostRecentValidNAVDataSet(DateTime time, bool failIfNoneExists = true)
        {
            // An empty collection is the only case in this method that can return null, and only
            // with failIfNoneExists false.
            if (m_DataSets.Count == 0)
            {
                if (failIfNoneExists)
                {
                    throw new InvalidOperationException("No NAV data available");
                }
                return null;
            }

            // only get valid NAV datasets, preferring those that can connect
            var connectedDataSets = GetAllValidNavDataSetsWithIndexes(time);

            // Most common case: all data sets are valid or in the future. Just use the one with the closest valid from
            if (m_ValidFromIndex.First().Key >= time)
            {
                // Reached when time is at or before the earliest ValidFrom; at equality those sets
                // are already active, yet this branch picks by creation date alone, without
                // looking at CanConnect or failIfNoneExists.
                return findNewestNAVDataSet(m_ValidFromIndex.First().Value);
            }
            // All data sets are valid or passed. Just find the one that most recently expired
            else if (m_ValidToIndex.Last().Key <= time)
            {
                // Time is at or after the latest ValidTo, so the pick is the newest-created of the
                // sets ending last, again with no failure for failIfNoneExists.
                return findNewestNAVDataSet(m_ValidToIndex.Last().Value);
            }

            // Third case. We have to handle the case where there some expired, active (valid) and/or
            // future data sets present. First priority is to use an active dataset. If there are more
            // than one, use the newest one. Second priority is the newest expired or future
            // dataset with the closest 'expired'/'valid' date (whatever is nearest)
            var activeIndex = -1;
            var activeDifference = new TimeSpan();
            var activeIndexList = new List<int>();
            if (connectedDataSets.Count == 0)
            {
                // No set is active at time, so every set, reachable or not, competes on distance
                // to its nearer edge.
                connectedDataSets = new Dictionary<int, INAVDataSet>(m_DataSets);
            }
            // This map holds the sets active at time, under their original keys. When any of
            // those can connect, it holds only the reachable ones. With none active it holds all sets.
            foreach (var p in connectedDataSets)
            {
                if (p.Value.ValidFrom <= time && p.Value.ValidTo >= time)
                {
                    activeIndexList.Add(p.Key);
                    // Use a valid data set
                    if (activeIndex < 0 || connectedDataSets[activeIndex].CreateDate < connectedDataSets[p.Key].CreateDate)
                    {
                        // The map holds either only active sets or no active ones, so this branch
                        // and the distance branches never meet in one call; among active sets the
                        // strictly latest CreateDate wins, and the first met wins ties.
                        activeIndex = p.Key;
                        activeDifference = new TimeSpan(0);
                    }
                }
                else if (activeIndex == -1)
                {
                    activeIndex = p.Key;
                    // An inactive set either starts after time or ended before it, so the distance
                    // is always positive; sets covering days 1 to 5 and 10 to 15, at day 7,
                    // measure 2 and 3 days.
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
                    TimeSpan newDif = new TimeSpan();
                    if (p.Value.ValidFrom > time)
                    {
                        newDif = p.Value.ValidFrom - time;
                    }
                    else
                    {
                        newDif = time - p.Value.ValidTo;
                    }

                    // Strict comparison keeps the first set met on equal distances; of the example
                    // sets, the one ending on day 5 wins.
                    if (newDif < activeDifference)
                    {
                        activeDifference = newDif;
                        activeIndex = p.Key;
                    }
                }
            }

            // With no active set this throws only when failIfNoneExists is true.
            if ((failIfNoneExists && activeIndexList.Count == 0) || activeIndex == -1)
            {
                throw new ArgumentOutOfRangeException();
            }
            return connectedDataSets[activeIndex];
        }

        /// <summary>
        /// Compares the first entry with itself and advances only when the current entry is not
        /// newer; after a newer one is taken, the same entry is checked again and then passed. For
        /// keys 0 and 1 created on days 5 and 8, 1 is returned. An empty list would throw on
        /// indexList[0], but each date-map list is created with one key.
        /// </summary>
        protected virtual INAVDataSet findNewestNAVDataSet(List<int> indexList)
        {
            var newestItemIdx = indexList[0];
            var currIdx = 0;

            ASLogManager.Instance.GetLogger(typeof(ENAVDataSets)).Debug($"Finding the newest NAV dataset. CurrentIndex: {currIdx}, NewestIndex: {newestItemIdx}");

            while (currIdx < indexList.Count)
            {
                int datasetIndex = indexList[currIdx];

                if (m_DataSets[datasetIndex].CreateDate > m_DataSets[newestItemIdx].CreateDate)
                {
                    newestItemIdx = datasetIndex;
                    ASLogManager.Instance.GetLogger(typeof(ENAVDataSets)).Debug($"m_DataSets [datasetIndex].CreateDate > m_DataSets [newestItemIdx].CreateDate. CurrentIndex: {datasetIndex}, NewestIndex: {newestItemIdx}");
                }
                else
                {
                    currIdx++;
                    ASLogManager.Instance.GetLogger(typeof(ENAVDataSets)).Debug($"currIdx++. CurrentIndex: {currIdx}, NewestIndex: {newestItemIdx}");
                }
            }
            ASLogManager.Instance.GetLogger(typeof(ENAVDataSets)).Debug($"Newest NAV dataset found. NewestIndex: {newestItemIdx}");

            return m_DataSets[newestItemIdx];
        }

        /// <summary>
        /// Inclusive at both ends and blind to CanConnect; order follows the dictionary.
        /// </summary>
        public IEnumerable<INAVDataSet> GetAllValidNavDataSets(DateTime time)
        {
            var ret = new List<INAVDataSet>();
            foreach (var dataSet in m_DataSets)
            {
                if (dataSet.Value.ValidFrom <= time && dataSet.Value.ValidTo >= time)
                {
                    ret.Add(dataSet.Value);
                }
            }
            return ret;
        }

        /// <summary>
        /// Keeps the original keys, which GetMostRecentValidNAVDataSet uses to index the result. If
        /// any active set can connect, only those come back: with active sets 2 and 5 and only 5
        /// reachable, the result is {5}; with neither reachable, both are returned.
        /// </summary>
        public Dictionary<int, INAVDataSet> GetAllValidNavDataSetsWithIndexes(DateTime time)
        {
            var ret = new Dictionary<int, INAVDataSet>();
            foreach (var dataSet in m_DataSets)
            {
                if (dataSet.Value.ValidFrom <= time && dataSet.Value.ValidTo >= time)
                {
                    ret.Add(dataSet.Key, dataSet.Value);
                }
            }

            // Where is lazy: Any stops at the first reachable set, and the return below runs the
            // filter again to build the dictionary.
            IEnumerable<KeyValuePair<int, INAVDataSet>> connectedDataSets = ret.Where(d => d.Value.CanConnect);
            if (connectedDataSets.Any()) {
                return ret.Where(d => d.Value.CanConnect).ToDictionary(d => d.Key, d => d.Value);
            
            }

            return ret;
        }

        /// <summary>
        /// True when any set covers the current local time, whether or not it can connect.
        /// </summary>
        public bool ContainsCurrentlyValidData()
        {
            return GetAllValidNavDataSets(DateTime.Now).Any();
        }
    }
}
