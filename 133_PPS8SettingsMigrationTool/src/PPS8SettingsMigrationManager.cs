/*
 * Coordinates per-account settings migration through one lazily created instance whose handler
 * list is resolved from the static Unity container when that instance is built. Candidate accounts
 * come from a UserAccountManager and are cached. SetSettingsMigrationStateForAllAccounts fills
 * each cached account's Settings from handler validation. GetAccountsToMigrate filters on those
 * Settings and caches its result, so the state should be set before its first call.
 * MigrateSettingsForAccounts then runs each handler's Migrate where validation reports the setting
 * as not yet migrated.
 */
using SelnoTix.Business.Configuration;
using SelnoTix.Business.Configuration.Providers.WebAPISettingsProvider;
using PPS8SettingsMigrationTool.Interfaces;
using System;
using System.Collections.Generic;
using System.Linq;
using Unity;

namespace PPS8SettingsMigrationTool
{
    public class PPS8SettingsMigrationManager
    {
        /// <summary>
        /// Created on the first read of Instance and reused afterwards.
        /// </summary>
        private static PPS8SettingsMigrationManager _instance;

        public static PPS8SettingsMigrationManager Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new PPS8SettingsMigrationManager();
                }
                return _instance;
            }
        }

        /// <summary>
        /// The constructor resolves handlers from this container, so
        /// IPrinterSettingsMigrationHandler must be registered before Instance is first read, or
        /// resolution fails.
        /// </summary>
        public static UnityContainer UnityContainer { get; } = new UnityContainer();

        /// <summary>
        /// Nothing resets either cache, so once filled each list is returned unchanged for the rest
        /// of the instance's life.
        /// </summary>
        private IEnumerable<AccountToMigrate> _possibleAccountsToMigrate;
        private IEnumerable<AccountToMigrate> _accountsToMigrate;

        private List<IMigrationHandler> MigrationHandlers { get; }

        private PPS8SettingsMigrationManager()
        {
            // The printer settings handler is the only handler; list order is the order handlers
            // run for each account.
            MigrationHandlers = new List<IMigrationHandler>
            {
                UnityContainer.Resolve<IPrinterSettingsMigrationHandler>(),
            };
        }


        public IEnumerable<AccountToMigrate> GetPossibleAccountsToMigrate()
        {
            if (_possibleAccountsToMigrate == null)
            {
                CreatePossibleAccountsToMigrate();
            }
            return _possibleAccountsToMigrate;
        }

        private void CreatePossibleAccountsToMigrate()
        {
            var userAccountManager = new UserAccountManager();
            _possibleAccountsToMigrate = userAccountManager.GetAccountsToMigrate();
        }

        public IEnumerable<AccountToMigrate> GetAccountsToMigrate()
        {
            if (_accountsToMigrate == null)
            {
                _accountsToMigrate = CreateAccountsToMigrate();
            }
            return _accountsToMigrate;
        }

        private IEnumerable<AccountToMigrate> CreateAccountsToMigrate()
        {
            var accounts = new List<AccountToMigrate>();

            foreach (var account in GetPossibleAccountsToMigrate())
            {
                // Accounts with null or empty Settings are kept. Only those whose every setting
                // has HasBeenMigrated set are skipped: [true, false] is kept, [true, true] is
                // skipped.
                if (account.Settings != null && account.Settings.Any())
                {
                    if (account.Settings.All(s => s.HasBeenMigrated))
                    {
                        continue;
                    }
                }
                accounts.Add(account);
            }

            return accounts;
        }

        public bool ShouldAccountsBeMigratedOnThisMachine()
        {
            var userAccountManager = new UserAccountManager();
            // Queries a fresh UserAccountManager instead of the cached list; one account with a
            // registered master user makes the result false.
            var hasAnyMasterUser = userAccountManager.GetAccountsToMigrate().Any(a => AreThereAnyMasterUsersForThisAccount(a));

            return !hasAnyMasterUser;//if there is no master user migrate local / standalone users 
        }

        public bool AreThereAnyMasterUsersForThisAccount(AccountToMigrate account)
        {
            if (account == null)
            {
                return false;
            }

            return account.HasAnyRegisteredMasterUsers();
        }

        public void SetSettingsMigrationStateForAllAccounts()
        {
            //set settings migration state for all accounts
            foreach (var accountToMigrate in GetPossibleAccountsToMigrate())
            {
                var settingsToMigrate = new List<SettingToMigrate>();

                foreach (var handler in MigrationHandlers)
                {
                    // Each handler overwrites ValidationResult, so with several handlers the
                    // account keeps only the last handler's result.
                    var validationResult = handler.Validate(accountToMigrate);

                    //set validation result to account
                    accountToMigrate.ValidationResult = validationResult;

                    //set to migrate only the settings that can be migrated
                    if (validationResult.IsSuccess)
                    {
                        // Failed validations add no entry, so Settings can end empty, and such
                        // accounts still pass the filter in CreateAccountsToMigrate.
                        settingsToMigrate.Add(new SettingToMigrate(){Setting = handler.Setting, HasBeenMigrated = validationResult.HasSettingBeenMigrated });
                    }
                }

                //set the settings to migrate to the account
                accountToMigrate.Settings = settingsToMigrate;
            }
        }

        public Dictionary<AccountToMigrate, List<AccountMigrationResult>> MigrateSettingsForAccounts(IEnumerable<AccountToMigrate> accounts)
        {
            // Null or empty input yields an empty dictionary without touching any handler.
            if (accounts == null || !accounts.Any())
            {
                return new Dictionary<AccountToMigrate, List<AccountMigrationResult>>();
            }

            var accountMigrationResults = new Dictionary<AccountToMigrate, List<AccountMigrationResult>>();

            // Each account becomes a dictionary key via Add, so the same account appearing twice
            // throws ArgumentException.
            foreach (var account in accounts)
            {
                var results = new List<AccountMigrationResult>();

                foreach (var migrationHandler in MigrationHandlers)
                {
                    //FIRST validate the account to see if setting should be migrated
                    var result = migrationHandler.Validate(account);
                    // Validation is repeated here rather than read from Settings; handlers whose
                    // setting is already migrated add no result, so an account's list may be
                    // empty.
                    if (!result.HasSettingBeenMigrated)
                    {
                        var migrationResult = migrationHandler.Migrate(account);
                        results.Add(migrationResult);
                    }
                }
                //add results for the account
                accountMigrationResults.Add(account, results);
            }

            return accountMigrationResults;
        }

        public static string ErrorMessage { get; set; }

        public static string ErrorString { get; set; }


        public static WebApiSettingsOptions GetOptions(User user)
        {
            // Prerequisites are rebuilt on every call; the options combine the user, the
            // configuration endpoint, the offline cache folder's full path and the fixed 20-minute
            // and 24-hour durations.
            ConfigurationPrerequisites configurationPrerequisites = ConfigurationUtilities.ConfigurationHelper.CreateConfigurationPrerequisites();

            return new WebApiSettingsOptions(user, configurationPrerequisites.ConfigurationApiEndPoint, TimeSpan.FromMinutes(20), configurationPrerequisites.OfflineCacheFolderPath.FullName,
                TimeSpan.FromHours(24));
        }
    }
}
