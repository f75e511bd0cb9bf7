using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.ManagerRepository
{
    /// <summary>
    /// Base class for both the generic and user-specific repositories that have managers.
    /// </summary>
    public abstract class MManagersRepository : IManagersRepository
    {
        #region Members
        /// <summary>
        /// Storage for managers.
        /// </summary>
        private Dictionary<Type, IManager> m_Managers;

        /// <summary>
        /// Readonly, so every resolve in this repository uses the factory it was built with.
        /// </summary>
        private readonly IManagerFactory r_ManagerFactory;
        #endregion

        #region Constructor
        protected MManagersRepository(IManagerFactory factory)
        {
            m_Managers = new Dictionary<Type, IManager>();
            this.r_ManagerFactory = factory;
        }
        #endregion

        #region IManagersRepository

        /// <summary>
        /// Specifies if this IManagersRepository is a generic repository (not user-specific)
        /// </summary>
        abstract public bool IsGeneric { get; }

        /// <summary>
        /// Specifies if this IManagersRepository is a user-specific repository
        /// </summary>
        abstract public bool IsUserSpecific { get; }
        #endregion IManagersRepository

        #region Public Methods

        /// <summary>
        /// Method that determines if the user for which the given IManager is responsible, 
        /// has already been initialised and stored in this manager's register.
        /// </summary>
        /// <param name="managerType">The managerType for which we have to find out if we are already initialised it or not.</param>
        /// <returns>True if the manager for the user has already been initialised.</returns>
        /// <exception cref="ArgumentNullException">If no valid manager is given</exception>
        /// <exception cref="ArgumentException">If a manager is specified for which the manager would not be valid any longer for the system, because of design changes</exception>"
        public bool IsManagerInitialised(Type managerType)
        {
            // The lock keeps the check consistent with registrations made on other threads at the
            // same time.
            lock (m_ManagersLock)
            {
                // Throws NullReferenceException, not ArgumentNullException, when managerType is
                // null, because isManager dereferences it.
                if (!this.isManager(managerType))
                {
                    throw new ArgumentException("Illegal manager type specified.");
                }
                return m_Managers.ContainsKey(managerType);
            }

        }

        #endregion

        #region Register
        /// <summary>
        /// Method for registering an already created IManager interface.
        /// This manager will also be reused by resolving the user.
        /// </summary>
        /// <param name="newManager">The manager we want to register</param>
        /// <exception cref="ArgumentNullException">If no valid manager is given</exception>
        /// <exception cref="ArgumentException">If a manager is specified for which the manager would not be valid any longer for the system, because of design changes</exception>"
        public abstract void RegisterManager(IManager newManager);
        /// <summary>
        /// Method that registers a manager in this Manager Register.
        /// The given manager type should implement the IManagerInterface.
        /// </summary>
        /// <param name="newManager">Manager instance to register</param>
        protected virtual void registerManager(IManager newManager)
        {
            // Checked before taking the lock so a null never touches the dictionary.
            if (newManager == null)
            {
                throw new ArgumentNullException();
            }

            lock (m_ManagersLock)
            {
                // Register the manager if not already stored
                if (!m_Managers.ContainsKey(newManager.GetType()))
                {
                    // Keyed by the concrete runtime type, not by the interface it was resolved
                    // through; a second manager of the same type is silently ignored.
                    m_Managers.Add(newManager.GetType(), newManager);
                }
            }
        }
        #endregion

        #region Resolve
        /// <summary>
        /// Resolves an already created IManager interface.
        /// </summary>
        /// <param name="managerType">The managerType we want to resolve</param>
        /// <returns>Manager resolved from this register</returns>
        /// <exception cref="ArgumentNullException">If no valid manager is given</exception>
        /// <exception cref="ArgumentException">If a manager is specified for which the manager would not be valid any longer for the system, because of design changes</exception>"
        public abstract IManager ResolveManager(Type managerType);
        /// <summary>
        /// Method that resolves an known IManager implementing from this Managerregister.
        /// The given manager type should implement the IManagerInterface, but will look for subclasses as well 
        /// (a manager whose type is a subclass of the given managerType).
        /// This registration will cache the given ManagerType and the ManagerInstance,
        /// meaning that only the first given managerType subclass instance will be registered.
        /// </summary>
        /// <param name="managerType">Manager type that is to be resolved</param>
        /// <returns>Manager instance of the given manager type that has been resolved</returns>
        protected virtual IManager resolveManager(Type managerType)
        {
            // The type must itself implement IManager; a class that does not implement it is
            // rejected even if the factory could create it.
            if (!this.isManager(managerType))
            {
                throw new ArgumentException("Illegal manager type specified.");
            }
            lock (m_ManagersLock)
            {
                // Check if manager already in register
                if (!m_Managers.ContainsKey(managerType))
                {
                    // Looks for a registered manager that is compatible with the requested type.
                    // Interfaces are matched by simple name only, so two interfaces with the same
                    // name in different namespaces count as a match. For a class, the test is
                    // whether a registered type derives from the requested type.
                    var result = managerType.IsInterface
                                     ? (from managerKeyValues in m_Managers
                                        where managerKeyValues.Key.GetInterface(managerType.Name) != null
                                        select managerKeyValues.Value)
                                     : (from managerKeyValues in m_Managers
                                        where managerKeyValues.Key.IsSubclassOf(managerType)
                                        select managerKeyValues.Value);

                    // Check if any compatible managers could be found (subtypes)
                    if (result.Count() > 0)
                    {
                        // When several managers match, dictionary order decides which one is
                        // returned. The match is not added under the requested key, so this scan
                        // runs again on every call.
                        return result.First();
                    }

                    // Runs while holding the lock, so a factory that resolves other managers
                    // re-enters this lock on the same thread; Monitor allows that.
                    var manager = managerFactory.CreateManager(managerType, this);
                    if (manager == null)
                    {
                        // A factory that returns null is not cached, so the next call asks the
                        // factory again.
                        return null;
                    }

                    // Goes through the virtual registerManager, not the checked RegisterManager,
                    // so the generic/user-specific restriction is not applied to factory-made
                    // managers.
                    registerManager(manager);
                    return manager;
                }

                // Only an exact key hit lands here; interface requests normally fall through to
                // the scan because keys are concrete types.
                return m_Managers[managerType];
            }
        }
        #endregion

        #region private methods
        /// <summary>
        /// Verifies the given type if this type represents a class that implements the IManager interface.
        /// </summary>
        /// <param name="managerType">The type we have to examine</param>
        /// <returns>true if the given type represents a class that implements the IManager interface, else false</returns>
        /// <exception cref="ArgumentNullException">If no valid manager is given</exception>
        protected virtual bool isManager(Type managerType)
        {
            // Matches by interface name only, and throws NullReferenceException when managerType
            // is null.
            return managerType.GetInterface(typeof(IManager).Name) != null;
        }

        /// <summary>
        /// Shared by register, resolve and the initialisation check, so they never change the
        /// dictionary at the same time.
        /// </summary>
        private object m_ManagersLock = new object();

        protected virtual IManagerFactory managerFactory
        {
            get { return r_ManagerFactory; }
        }
        #endregion
    }
}
