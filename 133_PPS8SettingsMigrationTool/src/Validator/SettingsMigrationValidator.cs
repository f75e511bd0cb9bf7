/*
 * Base for per-setting validators that check whether a setting already exists on the configuration
 * Web API for an account. Subclasses implement Validate and HasSettingBeenMigrated and share
 * GetOptions to build the connection options.
 */
using System;
using SelnoTix.Business.Configuration;
using SelnoTix.Business.Configuration.Providers.WebAPISettingsProvider;
using SelnoTix.Configuration.Contracts;
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.Domain.Users;
using SelnoTix.Utility.ASErrorHandling;
using ConfigurationUtilities;

namespace PPS8SettingsMigrationTool.Validator
{
    public abstract class SettingsMigrationValidator
    {
        public abstract AccountMigrationValidationResult Validate(AccountToMigrate account);

        public abstract bool HasSettingBeenMigrated(AccountToMigrate account);

        /// <summary>
        /// Takes the account's first registered user, decodes its password and pairs it with the
        /// configuration API endpoint and offline cache folder from ConfigurationHelper. It throws
        /// ArgumentException when the account or its users are missing.
        /// </summary>
        protected WebApiSettingsOptions GetOptions(AccountToMigrate account)
        {
            var user = UserAccountHelper.GetUserFromAccount(account);

            var user1 = UserAccountHelper.ConvertUser(user);

            var settingsHelper = ConfigurationHelper.CreateConfigurationPrerequisites();

            // The two fixed time spans, 20 minutes and 24 hours, are passed unchanged to
            // WebApiSettingsOptions.
            var options = new WebApiSettingsOptions(user1, settingsHelper.ConfigurationApiEndPoint,
                TimeSpan.FromMinutes(20), settingsHelper.OfflineCacheFolderPath.FullName, TimeSpan.FromHours(24));

            return options;
        }

    }
}
