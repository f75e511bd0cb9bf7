using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ManagerRepository
{
    /// <summary>
    /// This class is capable of resolving managers in a generic and non user-dependent manner.
    /// </summary>
    public class MGenericManagersRepository : MManagersRepository, IGenericManagersRepository
    {
        #region Members
        /// <summary>
        /// Neither this field nor m_Lock is read anywhere in this class; instances are made through
        /// the public constructor.
        /// </summary>
        private static MGenericManagersRepository m_Instance = null;
        private static object m_Lock = new object();
        /// <summary>
        /// We store all the users user internally.
        /// </summary>
        private Dictionary<IUser, MUserSpecificManagersRepository> m_Users;

        /// <summary>
        /// Guards m_Users only; the settings and license caches use m_InstanceLock, so the two
        /// locks never nest here.
        /// </summary>
        private object syncLock = new object();

        /// <summary>
        /// The settings internally stored, per customer.
        /// It is lazy loaded.
        /// </summary>
        private ISettingsManager m_SettingsManager;
        
        /// <summary>
        /// Cached after the first successful resolve; a null result is resolved again on the next
        /// call.
        /// </summary>
        private IMUserLicenseManager m_UserLicenseManager;
        private object m_InstanceLock = new object();
        #endregion

        #region constructor
        /// <summary>
        /// The factory is passed down to every user-specific repository this instance creates, so
        /// all of them build managers the same way.
        /// </summary>
        public MGenericManagersRepository(IManagerFactory factory)
            : base(factory)
        {
            m_Users = new Dictionary<IUser, MUserSpecificManagersRepository>();
        }
        #endregion
        #region IManagersRepository

        /// <summary>
        /// IGenericManagerRepositories are generic.
        /// </summary>
        public override bool IsGeneric
        {
            get { return true; }
        }

        /// <summary>
        /// IGenericManagerRepositories are generic.
        /// </summary>
        public override bool IsUserSpecific
        {
            get { return !IsGeneric; }
        }

        #endregion //Repository

        #region Specific Functionality
        /// <summary>
        /// Method that returns the user specific managers repository.
        /// </summary>
        /// <param name="user">User instance for for the IUserSpecificManagerRepository we want to return.</param>
        /// <returns>User specific IUserSpecificManagerRepository instance.</returns>
        public IUserSpecificManagersRepository UserInstance(IUser user)
        {
            return this.getUserManagersRepository(user);
        }

        #endregion

        #region Generic Properties
        /// <summary>
        /// The generic repository allows only IGenericManager instance as managers.
        /// </summary>
        /// <param name="newManager">Manager you give necessary for the "resolvemanager" pattern.</param>
        public override void RegisterManager(IManager newManager)
        {
            // Only generic managers may live here; user-specific managers belong in the per-user
            // repositories.
            if (newManager == null || newManager as IGenericManager == null)
            {
                throw new ASMediatorException("Illegal generic manager specified for the 'registermanager' method.",
                    null, SeverityLevel.Assert, null);
            }
            base.registerManager(newManager);
        }

        public override IManager ResolveManager(Type entityType)
        {
            return base.resolveManager(entityType);
        }
        /// <summary>
        /// Returns null, rather than throwing, when the resolved manager does not implement
        /// IGenericManager.
        /// </summary>
        public IGenericManager ResolveGenericManager(Type entityType)
        {
            return base.resolveManager(entityType) as IGenericManager;
        }

        /// <summary>
        /// Settings for the component
        /// </summary>
        public virtual IDomainSettings ApplicationSettings
        {
            get
            {
                // The lock makes sure only one settings manager is resolved, even when several
                // threads ask at once.
                ISettingsManager settingsManager;
                lock (m_InstanceLock)
                {
                    if (m_SettingsManager == null)
                    {
                        m_SettingsManager = base.resolveManager(typeof(ISettingsManager)) as ISettingsManager;
                    }
                    settingsManager = m_SettingsManager;
                }

                // Runs outside the lock and throws NullReferenceException if no settings manager
                // could be resolved or created.
                return settingsManager.GetDomainSettings();
            }
        }

        #endregion

        #region IGenericManager LHS Implementation

        public IMUserLicenseManager GetUserLicenseManager()
        {
            lock (m_InstanceLock)
            {
                if (m_UserLicenseManager == null)
                {
                    // The "as" cast gives null when the resolved manager is not an
                    // IMUserLicenseManager, and that null is returned to the caller.
                    m_UserLicenseManager = base.resolveManager(typeof(IMUserLicenseManager)) as IMUserLicenseManager;
                }
            }

            return m_UserLicenseManager;
        }

        /// <summary>
        /// With no particular user in scope, managers are resolved from this generic repository.
        /// </summary>
        public IManagersRepository GetDefaultUserManagerRepository()
        {
            return this;
        }

        #endregion

        #region Member methods
        /// <summary>
        /// Do the ACTUAL resolving of a repository specific to a user.
        /// </summary>
        /// <param name="user">User instance to resolve the user-specific managers of.</param>
        /// <returns></returns>
        protected virtual MUserSpecificManagersRepository getUserManagersRepository(IUser user)
        {
            // The lock covers both the lookup and the insert, so two threads asking for the same
            // user get the same repository.
            lock (this.syncLock)
            {
                // A null user would throw from the dictionary anyway; this check gives the clearer
                // exception.
                if (user == null)
                {
                    throw new ArgumentNullException();
                }

                // The local has the same name as the class; it holds the user's repository.
                MUserSpecificManagersRepository MGenericManagersRepository = null;

                // Check if a user specific managers register is initialised for the user.
                if (!this.m_Users.ContainsKey(user))
                {
                    // No initialised managers register exist for the manager of this user, create one:
                    MGenericManagersRepository = new MUserSpecificManagersRepository(this, this.managerFactory, user);
                    // Keys use IUser equality, so users that compare equal share one repository.
                    this.m_Users.Add(user, MGenericManagersRepository);
                }
                else
                {
                    MGenericManagersRepository = this.m_Users[user];
                }

                return MGenericManagersRepository;
            }
        }

        #endregion

        /// <summary>
        /// The user dictionary is cleared under syncLock, so it does not race with a lookup.
        /// Cleared users get fresh repositories on their next request.
        /// </summary>
        public void Clean()
        {
            lock (this.syncLock)
            {
                if (m_Users != null)
                    m_Users.Clear();
            }
            // Forces ApplicationSettings to resolve again on next access; the license manager
            // cache is kept.
            m_SettingsManager = null;
        }
    }
}
