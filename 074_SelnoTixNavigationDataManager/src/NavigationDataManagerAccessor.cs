using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASNAV;
using SelnoTix.NavigationDatabase.Route;

namespace SelnoTix.Domain.ASRoute
{
    public class NavigationDataManagerAccessor
    {
        private NavigationDataManagerAccessor() { }

        private static Dictionary<string, NavigationManager> _ManagerInstances;

        private static void InitializeManager(string connString)
        {
            if (!_ManagerInstances.ContainsKey(connString))
            {
                var instance = new NavigationManager(connString);
                _ManagerInstances.Add(connString, instance);
            }
        }

        /// <summary>
        /// Returns one manager per connection string, created on first request. The lock covers the
        /// lazy dictionary creation and the check-then-add.
        /// </summary>
        public static NavigationManager Instance(string connString)
        {
            lock (_ManagerLockObject)
            {
                if (_ManagerInstances == null)
                    _ManagerInstances = new Dictionary<string, NavigationManager>();

                if (!_ManagerInstances.ContainsKey(connString))
                    InitializeManager(connString);
                return _ManagerInstances[connString];
            }
        }

        /// <summary>
        /// The manager of the newest installed NAV2 data set valid at the time; with failIfNoneExists
        /// false, null when no data set is valid then.
        /// </summary>
        public static NavigationManager Instance(DateTime dateTime, bool failIfNoneExists = true)
        {
            string connString = NAVDataHelper.GetLatestValidNAV2ConnectionString(dateTime, failIfNoneExists);
            return string.IsNullOrEmpty(connString) ? null : Instance(connString);
        }

        /// <summary>
        /// The manager of an installed NAV2 data set (033's IATA look-up passes the set it picked).
        /// </summary>
        public static NavigationManager Instance(SelnoTix.Domain.ASInterfaces.EntityInterfaces.INAVDataSet navDataSet)
        {
            return Instance(navDataSet.ConnectionString);
        }

        private static object _ManagerLockObject = new object();
    }
}
