/*
 * Hands out one shared common-data object per connection string. It is built on the first request
 * and cached in a lock-guarded static dictionary, while user data gets a fresh object on every
 * call. The time-based overload resolves a connection string first, then goes through the same
 * cache.
 */
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using NavLookup;
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.NavLookup
{
    class NavLookupDataAccessor
    {
        /// <summary>
        /// Created lazily inside the lock. Keys are compared exactly, so strings that differ only
        /// in case or spacing get separate instances.
        /// </summary>
        private static Dictionary<string, NavLookupCommonData> s_CommonDataInstances;
        private static object s_LockObject = new object();

        public static NavLookupCommonData GetCommonDataInstance(DateTime time)
        {
            return GetCommonDataInstance(EApplication.GenericInstance.ApplicationSettings.GetNAV2ConnectionString(null, time, true));
        }
        public static NavLookupCommonData GetCommonDataInstance(String connectionString)
        {
            // The lock keeps two threads from both creating and adding an instance for the same
            // key, and a read from meeting another thread's add.
            lock (s_LockObject)
            {
                if (s_CommonDataInstances == null)
                {
                    s_CommonDataInstances = new Dictionary<string, NavLookupCommonData>();
                }

                // A null connection string makes ContainsKey throw ArgumentNullException.
                if (!s_CommonDataInstances.ContainsKey(connectionString))
                {
                    NavLookupCommonData d = new NavLookupCommonData(connectionString);
                    s_CommonDataInstances.Add(connectionString, d);
                }
                return s_CommonDataInstances[connectionString];
            }
        }
        public static NavLookupUserData GetUserDataInstance(IUser user)
        {
            return new NavLookupUserData(user);
        }
    }
}
