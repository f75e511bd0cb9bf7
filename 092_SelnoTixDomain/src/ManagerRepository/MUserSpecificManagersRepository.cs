/*
 * Per-user manager repository, created by the generic repository for one user. Each typed property
 * resolves its manager through the shared base lookup the first time it is read and caches the
 * result in its own field. The base lookup returns a registered manager whose type matches the
 * requested one or implements a same-named interface, and otherwise asks the factory, passing this
 * repository. Only IUserSpecificManager instances pass RegisterManager. All lazy fields share
 * m_InstanceLock, and the base class takes its own managers lock inside it, so first resolutions
 * on one repository run one at a time.
 */
using System;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ManagerRepository
{
    /// <summary>
    /// Class that manages the user-specific managers.
    /// </summary>
    public class MUserSpecificManagersRepository : MManagersRepository, IUserSpecificManagersRepository
    {
        #region Members

        /// <summary>
        /// The owner of this user specific managers register. The owner
        /// should delegate to this manager whenever appropriate.
        /// </summary>
        private IGenericManagersRepository r_Owner;

        /// <summary>
        /// Fixed for the repository's lifetime and used as the key for loading user settings.
        /// </summary>
        private readonly IUser r_User;
        private IUserSettings m_UserSettings;
        /// <summary>
        /// Each of these fields is null until its property is first read successfully, and none is
        /// ever reset in this class.
        /// </summary>
        private ICrewManager m_CrewManager;
        private IMAircraftManager m_AircraftManager;
        private IMFlightDefaultAircraftConfigurationManager m_FlightDefaultAircraftConfigurationManager;
        private IMStandardAlternateManager m_StandardAlternateManager;
        private IMSIDSTARAvailabilityManager m_SIDSTARAvailabilityManager;
        private IMStandardViaNotViaManager m_ViaNotViaManager;
        private IMATCRemarksManager m_ATCRemarksManager;
        private IMATCCallsignManager m_ATCCallsignManager;
        private IMTaxiManager m_TaxiManager;
        private IMFuelRulesManager m_FuelRulesManager;
        private IMRouteManager m_RouteManager;
        private IMRaimSettingsManager m_RaimSettingsManager;
        private IMEnRouteAlternateManager m_EnRouteAlternateManager;
        private IMEmailManager m_EmailManager;
        private IMMelManager m_Melmanager;
        private IMAdditionalAirportInformationManager m_AdditionalAirportInformationManager;
        private IMFuelPriceManager m_FuelPriceManager;
        private IMFuelStatisticsManager m_FuelStatisticsManager;
        private IMRunwaySelectionManager m_RunwaySelectionManager;
        private IMAdditionalProcedureDistancesManager m_AdditionalProcedureDistancesManager;
        private IMIndexManager m_IndexManager;
        /// <summary>
        /// Single lock shared by every lazy property, so a slow factory creation for one manager
        /// also delays first reads of the other properties on this repository.
        /// </summary>
        private object m_InstanceLock = new object();

        #endregion //Members

        #region Constructor

        /// <summary>
        /// Constructor of the MUserSpecificManagersRepository, that initialise's the managers of the user.
        /// </summary>
        /// <param name="user">the user for which to initialise.</param>
        internal MUserSpecificManagersRepository(IGenericManagersRepository owner, IManagerFactory factory, IUser user) : base(factory)
        {
            this.r_Owner = owner;
            this.r_User = user;
            // Settings are loaded on the first read of UserSettings, not here.
            m_UserSettings = null;
        }

        #endregion //Constructor

        #region IManagersRepository

        /// <summary>
        /// MUserManagersRepositories are not generic.
        /// </summary>
        public override bool IsGeneric
        {
            get { return false; }
        }

        /// <summary>
        /// MUserManagersRepositories are user-specific.
        /// </summary>
        public override bool IsUserSpecific
        {
            // Derived from IsGeneric, so the two flags always disagree.
            get { return !IsGeneric; }
        }


        #endregion //Repository

        #region Register
        /// <summary>
        /// The user-repository only accept user-specific managers.
        /// </summary>
        /// <param name="newManager">Manager you want to register.</param>
        public override void RegisterManager(IManager newManager)
        {
            // The `as` test rejects any manager that does not implement IUserSpecificManager, and
            // null fails the same check.
            if (newManager == null || newManager as IUserSpecificManager == null)
            {
                throw new ASMediatorException("Illegal user specific manager specified for the 'registermanager' method.",
                    null, SeverityLevel.Assert, null);
            }
            // A second manager of the same concrete type is silently ignored by the base method,
            // so the first registration wins.
            base.registerManager(newManager);
        }
        #endregion
        #region Resolve
        public override IManager ResolveManager(Type entityType)
        {
            // Returns whatever the base lookup finds, without the IUserSpecificManager check.
            return base.resolveManager(entityType);
        }
        public IUserSpecificManager ResolveUserSpecificManager(Type entityType)
        {
            // Yields null when the resolved manager is not an IUserSpecificManager or the factory
            // returned null.
            return base.resolveManager(entityType) as IUserSpecificManager;
        }
        #endregion

        #region User specific Properties

        /// <summary>
        /// Specific user settings for this user
        /// </summary>
        public IUserSettings UserSettings
        {
            get
            {
                lock (m_InstanceLock)
                {
                    if (m_UserSettings == null)
                    {
                        // Goes through the owner's ApplicationSettings, which lazily resolves a
                        // settings manager from the generic repository under the owner's own lock.
                        // The result is then asked for this user's instance.
                        m_UserSettings = r_Owner.ApplicationSettings.SettingsInstance(r_User);
                    }
                }
                return m_UserSettings;
            }
        }


        #endregion //specific user properties

        #region IIUserSpecificManager LHS Implementation

        /// <summary>
        /// Person or entity want to do something in or by the application.
        /// </summary>
        public virtual ICrewManager CrewManager
        {
            get
            {
                lock (m_InstanceLock)
                {
                    // Null serves as the "not yet resolved" marker, so if the factory returned
                    // null, the next read simply tries again.
                    if(m_CrewManager == null)
                    {
                        // On the first read the dictionary lookup by ICrewManager misses, because
                        // managers are stored under their concrete type. The interface scan then
                        // finds nothing, so the factory creates one, which is registered under its
                        // concrete type and cached here.
                        m_CrewManager = base.resolveManager(typeof(ICrewManager)) as ICrewManager;
                    }
                }
                // Read outside the lock; once set, the field keeps returning the same instance.
                return m_CrewManager;
            }
        }

        #endregion //IIUserSpecificManager

        #region IUserSpecificRepository LHS Implementation

        public virtual IUser User
        {
            // The user passed in by the owner at creation.
            get { return r_User; }
        }

        #endregion //IUserSpecificRepository

        #region specific managers

        public IMAircraftManager AircraftManager
        {
            get
            {
                lock (m_InstanceLock)
                {
                    if (m_AircraftManager == null)
                    {
                        // A manager registered earlier whose class implements IMAircraftManager is
                        // returned instead of a new one, because the interface scan runs before
                        // the factory.
                        m_AircraftManager = base.resolveManager(typeof(IMAircraftManager)) as IMAircraftManager;
                    }
                }
                return m_AircraftManager;
            }
        }

        public IMFlightDefaultAircraftConfigurationManager FlightDefaultAircraftConfigurationManager
        {
            get
            {
                lock (m_InstanceLock)
                {
                    if (m_FlightDefaultAircraftConfigurationManager == null)
                    {
                        // The interface match compares only the simple name, so a manager
                        // implementing an identically named interface from another namespace can
                        // be found. The cast below then gives null.
                        m_FlightDefaultAircraftConfigurationManager =
                            base.resolveManager(typeof(IMFlightDefaultAircraftConfigurationManager)) as
                            IMFlightDefaultAircraftConfigurationManager;
                    }
                }
                return m_FlightDefaultAircraftConfigurationManager;
            }
        }


        public IMRouteManager RouteManager
        {
            get
            {
                lock (m_InstanceLock)
                {
                    if (m_RouteManager == null)
                    {
                        // When several registered managers match, the scan takes the first one in
                        // dictionary enumeration order.
                        m_RouteManager = base.resolveManager(typeof (IMRouteManager)) as IMRouteManager;
                    }
                }
                return m_RouteManager;
            }
        }

        public IMStandardAlternateManager StandardAlternateManager
        {
            get
            {
                lock (m_InstanceLock)
                {
                    if (m_StandardAlternateManager == null)
                    {
                        // The factory receives this user-specific repository, not the owner, as
                        // the repository the new manager is created for.
                        m_StandardAlternateManager = base.resolveManager(typeof(IMStandardAlternateManager)) as IMStandardAlternateManager;
                    }
                }
                return m_StandardAlternateManager;
            }
        }

        public IMSIDSTARAvailabilityManager SIDSTARAvailabilityManager
        {
            get
            {
                lock (m_InstanceLock)
                {
                    if (m_SIDSTARAvailabilityManager == null)
                    {
                        // A factory-made manager is stored through the protected base method,
                        // which skips the IUserSpecificManager check applied in RegisterManager.
                        m_SIDSTARAvailabilityManager = base.resolveManager(typeof(IMSIDSTARAvailabilityManager)) as IMSIDSTARAvailabilityManager;
                    }
                }
                return m_SIDSTARAvailabilityManager;
            }
        }

        public IMStandardViaNotViaManager ViaNotViaManager
        {
            get
            {
                lock (m_InstanceLock)
                {
                    if (m_ViaNotViaManager == null)
                    {
                        // CreateManager runs while both m_InstanceLock and the base lock are held.
                        // A manager whose creation reads another property here re-enters these
                        // locks on the same thread, which Monitor allows.
                        m_ViaNotViaManager = base.resolveManager(typeof(IMStandardViaNotViaManager)) as IMStandardViaNotViaManager;
                    }
                }
                return m_ViaNotViaManager;
            }
        }

        public IMAdditionalProcedureDistancesManager AdditionalProcedureDistancesManager
        {
            get
            {
                lock (m_InstanceLock)
                {
                    if (m_AdditionalProcedureDistancesManager == null)
                    {
                        // If the requested interface does not extend IManager, the base throws
                        // ArgumentException; the lock is released and the field stays null.
                        m_AdditionalProcedureDistancesManager = base.resolveManager(typeof(IMAdditionalProcedureDistancesManager)) as IMAdditionalProcedureDistancesManager;
                    }
                }
                return m_AdditionalProcedureDistancesManager;
            }
        }

        public IMATCRemarksManager ATCRemarksManager
        {
            get
            {
                lock (m_InstanceLock)
                {
                    if (m_ATCRemarksManager == null)
                    {
                        // The lock only covers this repository; other users' repositories resolve
                        // in parallel.
                        m_ATCRemarksManager = base.resolveManager(typeof (IMATCRemarksManager)) as IMATCRemarksManager;
                    }
                }
                return m_ATCRemarksManager;
            }
        }

        public IMATCCallsignManager ATCCallsignManager
        {
            get
            {
                lock (m_InstanceLock)
                {
                    if (m_ATCCallsignManager == null)
                    {
                        m_ATCCallsignManager = base.resolveManager(typeof(IMATCCallsignManager)) as IMATCCallsignManager;
                    }
                }
                return m_ATCCallsignManager;
            }
        }
        
        public IMTaxiManager TaxiManager
        {
            get
            {
                lock (m_InstanceLock)
                {
                    if (m_TaxiManager == null)
                    {
                        m_TaxiManager = base.resolveManager(typeof (IMTaxiManager)) as IMTaxiManager;
                    }
                }
                return m_TaxiManager;
            }
        }

        public IMFuelRulesManager FuelRulesManager
        {
            get
            {
                lock (m_InstanceLock)
                {
                    if (m_FuelRulesManager == null)
                    {
                        m_FuelRulesManager = base.resolveManager(typeof (IMFuelRulesManager)) as IMFuelRulesManager;
                    }
                }
                return m_FuelRulesManager;
            }
        }
        public IMRaimSettingsManager RaimSettingsManager
        {
            get
            {
                lock (m_InstanceLock)
                {
                    if (m_RaimSettingsManager == null)
                    {
                        m_RaimSettingsManager = base.resolveManager(typeof (IMRaimSettingsManager)) as IMRaimSettingsManager;
                    }
                }
                return m_RaimSettingsManager;
            }
        }

        public IMMelManager MelManager
        {
            get
            {
                lock (m_InstanceLock)
                {
                    if (m_Melmanager == null)
                    {
                        m_Melmanager = base.resolveManager(typeof (IMMelManager)) as IMMelManager;
                    }
                }
                return m_Melmanager;
            }
        }

        public IIMStandardFuelPolciyManager StandardFuelPolicyManager
        {
            // No caching field and no m_InstanceLock: each read runs the base lookup. After the
            // first creation the interface scan finds the registered instance, so the same object
            // keeps coming back unless the factory returned null.
            get { return base.resolveManager(typeof (IIMStandardFuelPolciyManager)) as IIMStandardFuelPolciyManager; }
        }

        public IMFlightAgendaManager FlightAgendaManager
        {
            // Resolved on every read like StandardFuelPolicyManager, serialized only by the base
            // lock.
            get { return base.resolveManager(typeof (IMFlightAgendaManager)) as IMFlightAgendaManager; }
        }

        public IMEnRouteAlternateManager EnRouteAlternateManager
        {
            get
            {
                lock (m_InstanceLock)
                {
                    if (m_EnRouteAlternateManager == null)
                    {
                        m_EnRouteAlternateManager = base.resolveManager(typeof(IMEnRouteAlternateManager)) as IMEnRouteAlternateManager;
                    }
                }
                return m_EnRouteAlternateManager;
            }
        }

        public IMEmailManager EmailManager
        {
            get
            {
                lock (m_InstanceLock)
                {
                    if (m_EmailManager == null)
                    {
                        m_EmailManager = base.resolveManager(typeof (IMEmailManager)) as IMEmailManager;
                    }
                }
                return m_EmailManager;
            }

        }

        public IMFuelPriceManager FuelPriceManager
        {
            get
            {
                lock (m_InstanceLock)
                {
                    if (m_FuelPriceManager == null)
                    {
                        m_FuelPriceManager = base.resolveManager(typeof (IMFuelPriceManager)) as IMFuelPriceManager;
                    }
                }
                return m_FuelPriceManager;
            }
        }

        public IMFuelStatisticsManager FuelStatisticsManager
        {
            get
            {
                lock (m_InstanceLock)
                {
                    if (m_FuelStatisticsManager == null)
                    {
                        m_FuelStatisticsManager =
                            base.resolveManager(typeof (IMFuelStatisticsManager)) as IMFuelStatisticsManager;
                    }
                }
                return m_FuelStatisticsManager;
            }
        }

        public IMRunwaySelectionManager RunwaySelectionManager
        {
            get
            {
                lock (m_InstanceLock)
                {
                    if (m_RunwaySelectionManager == null)
                    {
                        m_RunwaySelectionManager =
                            base.resolveManager(typeof(IMRunwaySelectionManager)) as IMRunwaySelectionManager;
                    }
                }
                return m_RunwaySelectionManager;
            }
        }

        /// <summary>
        /// Plain per-user flag that starts as false; nothing in this class reads it.
        /// </summary>
        public bool ShouldUseGlobalFuelPriceForRouteCompare { get; set; }

        public IMAdditionalAirportInformationManager AdditionalAirportInformationManager
        {
            get
            {
                lock (m_InstanceLock)
                {
                    if (m_AdditionalAirportInformationManager == null)
                    {
                        m_AdditionalAirportInformationManager =
                            base.resolveManager(typeof (IMAdditionalAirportInformationManager)) as
                            IMAdditionalAirportInformationManager;
                    }
                }
                return m_AdditionalAirportInformationManager;
            }
        }

        public IMIndexManager IndexManager
        {
            get
            {
                lock (m_InstanceLock)
                {
                    if (m_IndexManager == null)
                    {
                        m_IndexManager =
                            base.resolveManager(typeof (IMIndexManager)) as
                            IMIndexManager;
                    }
                }
                return m_IndexManager;
            }
        }
        #endregion //Register
    }
}
