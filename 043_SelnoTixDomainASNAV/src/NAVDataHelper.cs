using System;
using System.Collections.Generic;
using System.Linq;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;

namespace SelnoTix.Domain.ASNAV
{
    /// <summary>
    /// The navigation data (NAV2) sets installed with the application: which one is valid at a
    /// time and its connection string, and one helper per data set for the look-ups made in it.
    /// </summary>
    public partial class NAVDataHelper
    {
        private static readonly Dictionary<string, NAVDataHelper> s_Instances = new Dictionary<string, NAVDataHelper>();
        private static readonly object s_Lock = new object();

        private NAVDataHelper(INAVDataSet navDataSet)
        {
            NAVDataSet = navDataSet;
        }

        /// <summary>
        /// The helper of the data set, made on the first call for that set.
        /// </summary>
        public static NAVDataHelper Instance(INAVDataSet navDataSet)
        {
            if (navDataSet == null)
            {
                throw new ArgumentNullException(nameof(navDataSet));
            }
            lock (s_Lock)
            {
                NAVDataHelper helper;
                if (!s_Instances.TryGetValue(navDataSet.ConnectionString, out helper))
                {
                    helper = new NAVDataHelper(navDataSet);
                    s_Instances.Add(navDataSet.ConnectionString, helper);
                }
                return helper;
            }
        }

        public INAVDataSet NAVDataSet { get; private set; }

        public string ConnectionString
        {
            get { return NAVDataSet.ConnectionString; }
        }

        /// <summary>
        /// The waypoints and navaids of the data set with this identifier (terminal points too when asked); the
        /// user's own waypoints are not part of a NAV2 data set and come from NavLookup's look-up.
        /// </summary>
        public IEnumerable<IPoint> GetAllWaypointsByIdentifier(string identifier, bool shouldIncludeTerminalPoints = false, bool shouldIncludeUserDefinedWaypoints = false, IUser user = null)
        {
            return Repository.GetAllWaypointsByIdentifier(identifier, shouldIncludeTerminalPoints);
        }

        /// <summary>The waypoints of the data set that are named after their position.</summary>
        public IEnumerable<IPoint> GetAllPseudoNamedWaypoints()
        {
            return Repository.PseudoNamedWaypoints.Values;
        }

        /// <summary>The standard routes (SRS) of the data set whose type is this, e.g. "APTAPT" for airport to airport.</summary>
        public IEnumerable<ESRSData> GetAllSRSItemsByType(string type)
        {
            var items = Repository.SRSDataElements;
            return items == null ? new List<ESRSData>() : items.Values.Where(i => i.Type == type).ToList();
        }

        private NavigationManager m_NavigationManager;

        /// <summary>The data set read into memory on first use.</summary>
        private NavigationRepository Repository
        {
            get
            {
                lock (s_Lock)
                {
                    return (m_NavigationManager ?? (m_NavigationManager = new NavigationManager(ConnectionString))).Repository;
                }
            }
        }

        /// <summary>
        /// The newest installed data set valid at the time; with failIfNoneExists false, null when
        /// there is none.
        /// </summary>
        public static INAVDataSet GetLatestValidNAV2DataSet(DateTime dateTime, bool failIfNoneExists)
        {
            return global::ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data().GetMostRecentValidNAVDataSet(dateTime, failIfNoneExists);
        }

        /// <summary>
        /// The connection string of the newest data set valid at the time.
        /// </summary>
        public static string GetLatestValidNAV2ConnectionString(DateTime dateTime, bool failIfNoneExists)
        {
            return global::ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetNAV2ConnectionString(null, dateTime, failIfNoneExists);
        }
    }
}
