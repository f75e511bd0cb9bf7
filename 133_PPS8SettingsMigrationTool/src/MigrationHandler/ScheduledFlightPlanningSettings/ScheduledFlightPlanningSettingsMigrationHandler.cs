/*
 * Migrates one account's scheduled flight planning settings. The legacy reader's result is cast to
 * a ScheduledFlightPlanningSettingsContract, and a WebApiSettingsWriter sends it to the scheduled
 * flight planning import path. Validate applies the shared account checks first and only then the
 * injected validator. Migrate is independent of Validate: any exception from finding the user,
 * reading or writing is caught and returned as a failed result holding the exception text.
 */
using SelnoTix.Business.Configuration;
using SelnoTix.Business.Configuration.Providers;
using SelnoTix.Configuration.Contracts;
using SelnoTix.Configuration.Contracts.PPS;
using SelnoTix.Configuration.Contracts.PPS.ScheduledFlightPlanning;
using PPS8SettingsMigrationTool.ExtensionMethods;
using PPS8SettingsMigrationTool.Interfaces;
using PPS8SettingsMigrationTool.Validator;
using System;
using ASInterfaces.UserInterfaces;

namespace PPS8SettingsMigrationTool.MigrationHandler.ScheduledFlightPlanningSettings
{
    public class ScheduledFlightPlanningSettingsMigrationHandler : BaseMigrationHandler, IScheduledFlightPlanningSettingsMigrationHandler
    {
        public ScheduledFlightPlanningSettingsMigrationHandler(ILegacyScheduledFlightPlanningSettingsDataReader legacyDataReader, IScheduledFlightPlanningSettingsMigrationValidator migrationValidator)
        {
            LegacyDataReader = legacyDataReader;
            MigrationValidator = migrationValidator;
        }

        /// <summary>
        /// Printed by its enum name in every error text this handler builds.
        /// </summary>
        public Settings Setting => Settings.ScheduledFlightPlanningSettings;

        public ILegacySettingsDataReader LegacyDataReader { get; }
        public IMigrationValidator MigrationValidator { get; }

        public AccountMigrationValidationResult Validate(AccountToMigrate accountToMigrate)
        {
            // A failed account check is returned as is, so the injected validator never sees an
            // incomplete account.
            var validatationResult = ValidateAccount(accountToMigrate, Setting);
            if (!validatationResult.IsSuccess)
                return validatationResult;

            // This is reached only with a complete account, so NameAndIcaoIdentifier gives the
            // Name-IcaoIdentifier form.
            if (MigrationValidator == null)
            {
                return new AccountMigrationValidationResult
                {
                    IsSuccess = false,
                    Error = "Could not validate migration of setting: " + Setting + " for this account: " + accountToMigrate.NameAndIcaoIdentifier() + ". Reason: Validator is missing."
                };
            }
            return MigrationValidator.Validate(accountToMigrate);
        }

        /// <summary>
        /// The result is successful only when the write completes and returns a non-null response.
        /// </summary>
        public AccountMigrationResult Migrate(AccountToMigrate accountToMigrate)
        {

            try {
                var migrationResult = new AccountMigrationResult();
                // The same user serves twice: GetSettingsWriter converts it for the writer
                // options, and GetOldSettings passes it to the legacy reader.
                var user = UserAccountHelper.GetUserFromAccount(accountToMigrate);
                var writer = GetSettingsWriter(user);

                var oldSettings = GetOldSettings(user);
                // Blocks on the asynchronous write from this synchronous method. Running it
                // through Task.Run keeps the await off the caller's context, and GetResult
                // rethrows the original exception into the catch below.
                var response = System.Threading.Tasks.Task.Run(async () =>
                        { 
                        return await writer                          
                                .WriteSettings(oldSettings);
                        }).GetAwaiter().GetResult();
                // A null response counts as a failed migration, even though no exception was
                // thrown.
                if (response == null)
                {
                    migrationResult.IsSuccess = false;
                    migrationResult.Error = Setting + " are not migrated. Result from Web API settings: missing result";
                    return migrationResult;
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e);
                return new AccountMigrationResult { IsSuccess = false, Error = e.ToString() };
            }

            return new AccountMigrationResult { IsSuccess = true };
        }

        /// <summary>
        /// If the reader returns another type, the as cast yields null instead of throwing.
        /// </summary>
        private ScheduledFlightPlanningSettingsContract GetOldSettings(IUser user)
        {
            return LegacyDataReader.ReadData(user) as ScheduledFlightPlanningSettingsContract;
        }

        /// <summary>
        /// Builds the writer with options for the converted user and the fixed scheduled flight
        /// planning import path.
        /// </summary>
        private WebApiSettingsWriter<ScheduledFlightPlanningSettingsContract> GetSettingsWriter(IUser user)
        {
            var options = PPS8SettingsMigrationManager.GetOptions(GetUser(user));

            var url = "/api/pps/scheduledflightplanning/import";
            return new WebApiSettingsWriter<ScheduledFlightPlanningSettingsContract>(options, url);
        }
    }
}
