/*
 * Loads and saves group download settings through one adapter held by a lazily created single
 * instance, and decides from those settings whether a user's current account should download. The
 * adapter is built once in the private constructor, so every caller of Instance shares it.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.Configurations.Adapters;
using ASInterfaces.ManagerInterfaces;
using System;
using System.Linq;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.Configurations.Entity.Settings;

namespace SelnoTix.Domain.Configurations.Mediator.Settings
{
    public class MGroupDownloadSettingsManager
    {
        static MGroupDownloadSettingsManager m_Instance;
        MGroupDownloadSettingsAdapter m_Adapter;
        

        MGroupDownloadSettingsManager()
        {
            m_Adapter = GetAdapter();
        }

        public static MGroupDownloadSettingsManager Instance()
        {
            if (m_Instance == null)
            {
                m_Instance = new MGroupDownloadSettingsManager();
            }
            return m_Instance;
        }

        protected MGroupDownloadSettingsAdapter GetAdapter()
        {
            return new MGroupDownloadSettingsAdapter();
        }

        public EGroupDownloadSettings LoadGroupDownloadSettings()
        {
            return m_Adapter.LoadGroupDownloadSettings();
        }

        public bool SaveGroupDownloadSettings(EGroupDownloadSettings groupDownloadSettings)
        {
            return m_Adapter.SaveGroupDownloadSettings(groupDownloadSettings);
        }

        public bool IsGroupDownloadEnabled(IUser user)
        {
            var account = user.CurrentAccount;
            EGroupDownloadSettings settings = null;
            try
            {
                // Settings are loaded again on each call, and any exception during loading makes
                // the answer false.
                settings = LoadGroupDownloadSettings();
            }
            catch (Exception ex)
            {
                return false;
            }
            // An account entry matches when its Name equals the account's ICAO_ID and
            // PerformDownload is set. The user entry named All is checked first, then the entry
            // named like the account. For example, with ICAO_ID ABCD, All holding ABCD with false
            // and the account-named entry holding ABCD with true, the result is true.
            var allUserSettings = settings.Users.FirstOrDefault(u => u.Name == @"All");
            if (allUserSettings?.Accounts != null &&
                allUserSettings.Accounts.Any(a => a.Name == account.ICAO_ID && a.PerformDownload))
                return true;
            var userSettings = settings.Users.FirstOrDefault(u => u.Name == account.Name);
            if (userSettings?.Accounts != null &&
                userSettings.Accounts.Any(a => a.Name == account.ICAO_ID && a.PerformDownload))
                return true;
            return false;
        }
    }
}
