/*
 * Caches one bound PPS8Configuration per user name. It builds this from a per-user configuration
 * root that layers a corporate XML file, two web-API settings providers and a ppsstam.dat file.
 * GetConfiguration binds lazily and builds the root on first use. A reload of the root evicts only
 * the bound object, so the next call rebinds from the same root's fresh data.
 * ResetUserConfiguration drops both caches and disposes the root's providers. Initialize must run
 * before the first root is built, because the folder paths and API address come from the stored
 * prerequisites.
 */
using System;
using System.Collections.Concurrent;
using System.IO;
using System.Linq;
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Business.Configuration.Providers;
using SelnoTix.Business.Configuration.Providers.CorporateDataProvider;
using SelnoTix.Business.Configuration.Providers.PPSStamDataProvider;
using SelnoTix.Business.Configuration.Providers.WebAPISettingsProvider;
using SelnoTix.Utility.ASErrorHandling;
using Microsoft.Extensions.Configuration;
using Microsoft.Extensions.Primitives;

namespace SelnoTix.Business.Configuration
{
    public class Config
    {
        /// <summary>
        /// Serves as the polling period of the XML, ppsstam and web-API providers alike.
        /// </summary>
        private static readonly TimeSpan CONFIG_RELOAD_INTERVAL = TimeSpan.FromMinutes(20);
        private static readonly ASLog _log = ASLogManager.Instance.GetLogger(typeof(Config));
        /// <summary>
        /// Keyed by UserName and evicted on every reload of that user's root, unlike
        /// UserConfigurationRoots, which only ResetUserConfiguration clears.
        /// </summary>
        private static readonly ConcurrentDictionary<string, PPS8Configuration> UserPPS8Configuration = new ConcurrentDictionary<string, PPS8Configuration>();
        private static readonly ConcurrentDictionary<string, IConfigurationRoot> UserConfigurationRoots = new ConcurrentDictionary<string, IConfigurationRoot>();

        /// <summary>
        /// Becomes the expiry of each account's offline cache of web-API settings.
        /// </summary>
        private const int OFF_LINE_FILES_VALIDITY_HOURS = 24;

        private static ConfigurationPrerequisites _configurationPrerequisites;
        
        public static void Initialize(ConfigurationPrerequisites configPrerequisites)
        {
            _configurationPrerequisites = configPrerequisites;
        }

        /// <summary>
        /// ConcurrentDictionary may run the factory on several threads at once for one name;
        /// ResolvePPS8ConfigurationForUser still keeps a single shared root.
        /// </summary>
        public static PPS8Configuration GetConfiguration(User user) =>
            UserPPS8Configuration.GetOrAdd(user.UserName, _ => ResolvePPS8ConfigurationForUser(user));
        
        public static void ResetUserConfiguration(User user)
        {
            // Removing the root before evicting the bound object makes the next GetConfiguration
            // build a new root instead of rebinding from the old one.
            UserConfigurationRoots.TryRemove(user.UserName, out var root);
            UserConfigurationHasChanged(user);
            if (root == null)
                return;
            
            var disposableProviders = root.Providers.OfType<IDisposable>();
            foreach (var disposableProvider in disposableProviders)
                disposableProvider.Dispose();
        }

        private static PPS8Configuration ResolvePPS8ConfigurationForUser(User user)
        {
            _log.Info($"Resolving configuration for {user.UserName}.");
            if (!UserConfigurationRoots.TryGetValue(user.UserName, out var root))
            {
                var built = BuildConfigurationRootForUser(user);
                root = UserConfigurationRoots.GetOrAdd(user.UserName, built);
                // Another thread stored its root first, so the one just built is thrown away and
                // its disposable providers are disposed.
                if (!ReferenceEquals(root, built))
                    foreach (var disposableProvider in built.Providers.OfType<IDisposable>())
                        disposableProvider.Dispose();
            }
            return root.Get<PPS8Configuration>();
        }

        private static IConfigurationRoot BuildConfigurationRootForUser(User user)
        {
            var account = user.Account;
            var accountFolder = Path.Combine(_configurationPrerequisites.PPS8SharedFolderPath.FullName, account.ICAO_ID);
            var corporateSettingsXmlFile = Path.Combine(accountFolder, @"Configuration\CorporateSettings.xml");
            var ppsStamDataFile = Path.Combine(accountFolder, @"Configuration\ppsstam.dat");
            var accountspecificOfflineCacheFolder = Path.Combine(_configurationPrerequisites.OfflineCacheFolderPath.FullName, account.ICAO_ID);

            _log.Info($"Building configuration root for {user.UserName}");
            var apiOptions = new WebApiSettingsOptions(user, _configurationPrerequisites.ConfigurationApiEndPoint, CONFIG_RELOAD_INTERVAL, accountspecificOfflineCacheFolder, TimeSpan.FromHours(OFF_LINE_FILES_VALIDITY_HOURS));

            // Build calls Load on each provider, and the web-API providers block until their first
            // poll finishes, so this can wait on the network. Providers added later override
            // earlier ones on the same key.
            var root =
                new ConfigurationBuilder().AddCorporateDataXmlFile(corporateSettingsXmlFile, CONFIG_RELOAD_INTERVAL)
                    .AddWebApiPrinterConfigurations(apiOptions)
                    .AddWebApiScheduledFlightPlanningConfigurations(apiOptions)
                    .AddPPSStamDataFile(ppsStamDataFile, CONFIG_RELOAD_INTERVAL)
                    .Build();
            
            // OnChange re-subscribes to each new reload token, so every later reload by any
            // provider evicts this user's cached PPS8Configuration.
            ChangeToken.OnChange(
                    () => root.GetReloadToken(),
                    () => UserConfigurationHasChanged(user));

            return root;
        }

        private static void UserConfigurationHasChanged(User user)
        {
            _log.Info($"Removing {user.UserName} from UserPPS8Configuration");
            UserPPS8Configuration.TryRemove(user.UserName, out _);
        }
    }
}
