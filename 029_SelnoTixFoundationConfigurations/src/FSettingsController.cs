using System;
using System.Collections.Generic;
using Microsoft.Win32;
using SelnoTix.Foundation.ConfigurationsFoundation.Exceptions;

namespace SelnoTix.Foundation.ConfigurationsFoundation
{
    /// <summary>
    /// The one place the application gets its settings trees from: the per-user common settings
    /// (HKCU\SOFTWARE\SELNOTIX), the installation settings (HKLM\SOFTWARE\SELNOTIX) and the
    /// corporate settings files. Registry trees are read afresh on each call; corporate trees are
    /// kept per file until a reload is forced. Writes made through the registry stores to the
    /// common settings raise CurrentUserSettingsChanged.
    /// </summary>
    public class FSettingsController
    {
        private const string SettingsPath = @"SOFTWARE\SELNOTIX";
        private static readonly object s_InstanceLock = new object();
        private static FSettingsController s_Instance;
        private readonly Dictionary<string, FSettingsItem> m_CorporateSettings = new Dictionary<string, FSettingsItem>(StringComparer.OrdinalIgnoreCase);

        private FSettingsController()
        {
        }

        /// <summary>
        /// Set, the installation settings are read from the 64-bit registry view, so a 32-bit
        /// process is not redirected to WOW6432Node.
        /// </summary>
        public static bool Disable54Redirect { get; set; }

        public static FSettingsController Instance()
        {
            lock (s_InstanceLock)
            {
                return s_Instance ?? (s_Instance = new FSettingsController());
            }
        }

        public event EventHandler CurrentUserSettingsChanged;

        /// <summary>
        /// The per-user settings tree; the key is created when missing. Null when it cannot be read.
        /// </summary>
        public FSettingsItem CommonSettings
        {
            get { return Read(() => new FCurrentUserRegistrySettings(SettingsPath, true)); }
        }

        /// <summary>
        /// The installation settings tree; null when the key is missing or cannot be read.
        /// </summary>
        public FSettingsItem InstallSettings
        {
            get { return Read(() => new FLocalMachineRegistrySettings(SettingsPath, Disable54Redirect ? RegistryView.Registry64 : RegistryView.Default)); }
        }

        public FSettingsItem CorporateSettings(string fileName, bool forceReload)
        {
            lock (m_CorporateSettings)
            {
                FSettingsItem settings;
                if (forceReload || !m_CorporateSettings.TryGetValue(fileName, out settings))
                {
                    settings = new FCorporateSettings(fileName).GetAllSettings();
                    m_CorporateSettings[fileName] = settings;
                }
                return settings;
            }
        }

        internal void OnRegistryChanged(string keyName)
        {
            string common = Registry.CurrentUser.Name + "\\" + SettingsPath;
            if (keyName.StartsWith(common, StringComparison.OrdinalIgnoreCase)
                && (keyName.Length == common.Length || keyName[common.Length] == '\\'))
                CurrentUserSettingsChanged?.Invoke(this, EventArgs.Empty);
        }

        private static FSettingsItem Read(Func<FRegistrySettings> open)
        {
            try
            {
                return open().GetAllSettings();
            }
            catch (SolroTecException)
            {
                return null;
            }
        }
    }
}
