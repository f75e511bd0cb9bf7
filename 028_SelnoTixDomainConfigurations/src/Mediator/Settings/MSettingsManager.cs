/*
 * Provides domain settings and per-user settings. It builds the domain settings once from a
 * registry settings adapter and caches them until that adapter reports a change to the current
 * user's settings. The change handler drops both the cached settings and the adapter, so the next
 * GetDomainSettings call creates a new adapter, subscribes to it and rebuilds the settings.
 * Instances come from CreateManagerInstance and register themselves with the given repository.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.Configurations.Adapters;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.Utility;
using System;

namespace SelnoTix.Domain.Configurations.Mediator.Settings
{
    public class MSettingsManager : ISettingsManager
    {
        private IDomainSettings m_DomainSettings;
        private MRegistrySettingsAdapter m_RegistryAdapter;
        private object m_InstanceLock = new object();

        #region Constructor
        protected MSettingsManager(IManagersRepository owner)
        {
            //in constructor register this manager to repository
            owner.RegisterManager(this);
        }
        #endregion

        #region Type instance creator
        public static ISettingsManager CreateManagerInstance(IManagersRepository owner)
        {
            return new MSettingsManager(owner);
        }
        #endregion

        /// <summary>
        /// The lock makes concurrent first callers share one settings object. The local copy is
        /// what gets returned, so clearing the field afterwards does not turn this result into
        /// null.
        /// </summary>
        public  IDomainSettings GetDomainSettings()
        {
            IDomainSettings settings;
            lock (m_InstanceLock)
            {
                settings = m_DomainSettings;
                if (settings == null)
                {
                    settings = createDomainSettings();
                    m_DomainSettings = settings;
                }
            }
            return settings;
        }
        /// <summary>
        /// Each call goes through GetDomainSettings, so after an invalidation the user settings
        /// come from freshly built domain settings.
        /// </summary>
        public IUserSettings GetUserSettings(IUser user)
        {
            
            var domainSettings = GetDomainSettings();
            return domainSettings.SettingsInstance(user);
        }

        private void GetSetting(ILocation location)
        {
            
        }

        #region IManager Members...

        /// <summary>
        /// The adapter is created on first read and subscribed to at that moment. Being virtual,
        /// this property lets a subclass change how the adapter is obtained.
        /// </summary>
        protected virtual MRegistrySettingsAdapter registrySettingsAdapter
        {
            get
            {
                if (m_RegistryAdapter == null)
                {
                    m_RegistryAdapter = new MRegistrySettingsAdapter();
                    m_RegistryAdapter.CurrentUserSettingsChanged += m_RegistryAdapter_CurrentUserSettingsChanged;
                    
                }
                return m_RegistryAdapter;
            }
        }

        private void m_RegistryAdapter_CurrentUserSettingsChanged(object sender, EventArgs e)
        {
            InvalidateCurrentUserSettings();
        }

        private void InvalidateCurrentUserSettings()
        {
            m_DomainSettings = null;
            m_RegistryAdapter = null;
        }


        protected virtual IDomainSettings createDomainSettings()
        {
            return registrySettingsAdapter.CreateDomainSettings();
        }
        #endregion
        #region IManager Members...
        public Type EntityType
        {
            get
            {
                return typeof(global::ASInterfaces.ManagerInterfaces.ISettingsManager);
            }
        }
        #endregion
    }
}
