/*
 * Caches one MUserLicenses collection per account and answers license queries from it, fetching on
 * demand. A cache miss goes through retrieveUserLicense, createUserLicenses and
 * MUserLicenses.Create, which asks a new MLicenseAdapter for one license per user, covering all
 * installed users or a given list. GetUserLicense recovers from a failed lookup by rebuilding the
 * account's collection with that user added. GetUserLicenses only reads accounts that are already
 * cached. One lock object guards the dictionary, and the nested locks in the helpers succeed
 * because C# locks are re-entrant on the same thread.
 */
using SelnoTix.Utility.ASErrorHandling;
using System.Collections.Generic;
using ASInterfaces.UserInterfaces;
using System;
using ASConfiguration;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.Configurations.Mediator.Adapters;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.Configurations.Mediator.UserLicenses.Repositories;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.Configurations.Exceptions;
using SelnoTix.Utility;
using SelnoTix.Domain.Users;
using System.IO;

namespace SelnoTix.Domain.Configurations.Mediator.UserLicenses
{
    public class MUserLicenseManager : IMUserLicenseManager
    {
        /// <summary>
        /// Keyed by IAccount, so lookups depend on how the account type defines equality. Entries
        /// are added on first fetch and replaced on update, and this class never removes them.
        /// </summary>
        private readonly Dictionary<IAccount, MUserLicenses>
            m_PPSAccountLicenses;

        private object m_InstanceLock = new object();
        private readonly object m_PPSAccountLicenses_LockObject = new object();


        #region Constructor
        internal MUserLicenseManager(ASInterfaces.ManagerInterfaces.ManagerRepository.IManagersRepository owner)
        {
            //in constructor register this manager to repository
            owner.RegisterManager(this);
            m_PPSAccountLicenses = new Dictionary<IAccount, MUserLicenses>();
        }
        #endregion

        #region Type instance creator
        public static IMUserLicenseManager CreateManagerInstance(ASInterfaces.ManagerInterfaces.ManagerRepository.IManagersRepository owner)
        {

            return new MUserLicenseManager(owner);
        }
        #endregion

        #region IManager Members...
        public Type EntityType
        {
            get { return typeof(global::ASInterfaces.ManagerInterfaces.IMUserLicenseManager);}
        }
        #endregion

        /// <summary>
        /// The users argument matters only for the first fetch of an account. Once the account is
        /// cached, later calls return the cached users whatever list is passed.
        /// </summary>
        public  IEnumerable<IUser> GetLicensedUsers(IAccount account, ICollection<IUser> users = null)
        {
            lock (m_PPSAccountLicenses_LockObject)
            {
                if (m_PPSAccountLicenses.ContainsKey(account))
                    return m_PPSAccountLicenses[account].GetLicensedUsers();
                
                // A null users list makes the fetch cover all installed users. Any read failure
                // surfaces as the exception thrown inside retrieveUserLicense.
                var licenseSudccess = retrieveUserLicense(account, users);
                if (!licenseSudccess)
                    throw new ASLicenseException("Unable to read license data for account '" + account.ICAO_ID + "'");
                else
                    return m_PPSAccountLicenses[account].GetLicensedUsers();
            }
        }
        

        /// <summary>
        /// If useInstalledUsers is false and the account is not yet cached, only this user's
        /// license is fetched, and the cache then holds just that user for the account.
        /// </summary>
        public IUserLicense GetUserLicense(IUser user, bool useInstalledUsers = true)
        {
            lock (m_PPSAccountLicenses_LockObject)
            {
                ICollection<IUser> users = null;
                if (!useInstalledUsers)
                {
                    users = new List<IUser> { user };
                }

                if (!m_PPSAccountLicenses.ContainsKey(user.CurrentAccount))
                {
                    var licenseSudccess = retrieveUserLicense(user.CurrentAccount, users);
                    if (!licenseSudccess)
                        throw new ASLicenseException("Unable to read license data for account '" + user.CurrentAccount.ICAO_ID + "'");
                }
                IUserLicense license = null;
                try
                {
                    // MUserLicenses.GetUserLicense matches by Id and throws when the user is
                    // absent. The catch takes any exception, rebuilds the account's collection
                    // with this user included and looks up again; a second failure propagates. For
                    // example, with A and B cached, asking for C fails, the account is fetched
                    // again for A, B and C, and C's license is returned.
                    license = m_PPSAccountLicenses[user.CurrentAccount].GetUserLicense(user);
                }
                catch (Exception ex)
                {
                    var updateSuccess = updateUserLicense(user.CurrentAccount, user);
                    license = m_PPSAccountLicenses[user.CurrentAccount].GetUserLicense(user);
                }
                return license;
            }
        }

        /// <summary>
        /// Throws unless one of the other methods has already cached the account. Each cached
        /// user's license is then looked up by Id and added to a new dictionary, so callers can
        /// change the result without touching the cache.
        /// </summary>
        public IDictionary<IUser, IUserLicense> GetUserLicenses(IAccount account)
        {
            lock (m_PPSAccountLicenses_LockObject)
            {
                if (m_PPSAccountLicenses == null || !m_PPSAccountLicenses.ContainsKey(account))
                {
                    throw new ASLicenseException("User license is not properly initialised.");
                }
            }
            var userLicenses = m_PPSAccountLicenses[account];
            var licensedUsers = userLicenses.GetLicensedUsers();
            var dictionary = new Dictionary<IUser, IUserLicense>();
            foreach (var user in licensedUsers)
            {
                dictionary.Add(user, userLicenses.GetUserLicense(user));
            }
            return dictionary;
        }

        /// <summary>
        /// At this stage (PPS 7.2), only updating a single user is possible. This method gets the existing licenses for an account, then incorporates a 
        /// new license or updated license into the stored license collection.
        /// </summary>
        protected bool updateUserLicense(IAccount account, IUser newUser)
        {
            lock (m_PPSAccountLicenses_LockObject)
            {
                if (m_PPSAccountLicenses == null || !m_PPSAccountLicenses.ContainsKey(account))
                {
                    throw new ASLicenseException("User license is not properly initialised.");
                }
            }
            // Every existing user except the one with newUser's Id is kept, and newUser is added
            // last. All of the account's licenses are therefore fetched again, not only the new
            // one, and the fresh collection replaces the cached entry.
            var existingLicensedUsers = m_PPSAccountLicenses[account].GetLicensedUsers();
            var users = new List<IUser>();
            foreach (var existingUser in existingLicensedUsers)
            {
                // replace an existing license for this user with a new one
                if (existingUser.Id != newUser.Id)
                    users.Add(existingUser);
            }
            users.Add(newUser);
            var licenses = createUserLicenses(account, users);
            if (licenses != null)
            {
                lock (m_PPSAccountLicenses_LockObject)
                {
                    m_PPSAccountLicenses[account] = licenses;
                }
            }
            else
            {
                throw new ASLicenseException("Unable to read license data for account '" + account.ICAO_ID + "'");
            }
            return true;
        }

        /// <summary>
        /// Gets/sets all licenses for an account
        /// </summary>
        /// <param name="account">The account for which licenses are to be retrieved/updated.</param>
        /// <param name="users">An optional list of users for whom to retrieve a license. If not provided, then all installed users' licenses will be retrieved</param>
        protected bool retrieveUserLicense(IAccount account, ICollection<IUser> users = null)
        {
            // The fetch runs before this lock is taken. If the account was cached in the meantime,
            // the existing entry is kept and the new one is discarded.
            var licenses = createUserLicenses(account, users);
            if (licenses != null)
            {
                lock (m_PPSAccountLicenses_LockObject)
                {
                    if (!m_PPSAccountLicenses.ContainsKey(account))
                    {
                        m_PPSAccountLicenses.Add(account, licenses);
                    }
                }
            }
            else
            {
                throw new ASLicenseException("Unable to read license data for account '" + account.ICAO_ID + "'");
            }
            return true;
        }

        private  MUserLicenses createUserLicenses(IAccount account, ICollection<IUser> users = null)
        {
            return MUserLicenses.Create(users, getLicenseAdapter(account));
        }

        /// <summary>
        /// A new adapter for each fetch means the choice between service and cached data in
        /// MLicenseAdapter is made again on every fetch.
        /// </summary>
        private MLicenseAdapter getLicenseAdapter(IAccount account)
        {
            return new MLicenseAdapter(account);
        }

        public IUser User { get { throw new NotImplementedException(); } }
    }
}
