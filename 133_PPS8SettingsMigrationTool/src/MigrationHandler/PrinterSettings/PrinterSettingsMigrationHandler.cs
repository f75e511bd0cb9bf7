/*
 * Migrates one account's printer settings. The legacy reader supplies a PrinterSettingsContract
 * for the account's user, and a WebApiSettingsWriter sends it to the printer import path. Validate
 * runs the shared account checks and then the injected validator. Migrate doesn't call Validate,
 * and it turns every exception, including a missing legacy settings file, into a failed result
 * carrying the exception text.
 */
using SelnoTix.Business.Configuration;
using SelnoTix.Business.Configuration.Providers;
using SelnoTix.Configuration.Contracts;
using SelnoTix.Configuration.Contracts.PPS.Printer;
using PPS8SettingsMigrationTool.ExtensionMethods;
using PPS8SettingsMigrationTool.Interfaces;
using PPS8SettingsMigrationTool.Validator;
using System;
using ASInterfaces.UserInterfaces;

namespace PPS8SettingsMigrationTool.MigrationHandler.PrinterSettings
{
    public class PrinterSettingsMigrationHandler : BaseMigrationHandler, IPrinterSettingsMigrationHandler
    {
        public PrinterSettingsMigrationHandler(ILegacyPrinterSettingsDataReader legacyDataReader, IPrinterSettingsMigrationValidator migrationValidator)
        {
            LegacyDataReader = legacyDataReader;
            MigrationValidator = migrationValidator;
        }

        /// <summary>
        /// Appears in error texts, where concatenation prints the enum name, as in "PrinterSettings
        /// are not migrated".
        /// </summary>
        public Settings Setting => Settings.PrinterSettings;

        public ILegacySettingsDataReader LegacyDataReader { get; }
        public IMigrationValidator MigrationValidator { get; }

        public AccountMigrationValidationResult Validate(AccountToMigrate accountToMigrate)
        {
            var validatationResult = ValidateAccount(accountToMigrate, Setting);
            if (!validatationResult.IsSuccess)
                return validatationResult;

            // This runs only after the account checks pass, so the label in this message has both
            // name parts.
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
        /// Success needs only a non-null response from the writer; the response's content isn't
        /// inspected.
        /// </summary>
        public AccountMigrationResult Migrate(AccountToMigrate accountToMigrate)
        {
            try
            {
                var migrationResult = new AccountMigrationResult();
                var user = UserAccountHelper.GetUserFromAccount(accountToMigrate);
                var writer = GetSettingsWriter(user);
                var oldSettings = GetOldSettings(user);

                // Runs the asynchronous write on the thread pool and blocks for its result so that
                // Migrate stays synchronous. GetResult rethrows the task's own exception, which
                // the catch below turns into a failed result.
                var response = System.Threading.Tasks.Task.Run(async () =>
                    { 
                     return await writer
                            .WriteSettings(oldSettings); 
                    }).GetAwaiter().GetResult();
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
        /// The as cast turns a result of any other type into null rather than throwing.
        /// </summary>
        private PrinterSettingsContract GetOldSettings(IUser user)
        {
            return LegacyDataReader.ReadData(user) as PrinterSettingsContract;
        }

        /// <summary>
        /// The writer's options come from the converted user. The relative import path is fixed for
        /// printer settings.
        /// </summary>
        private WebApiSettingsWriter<PrinterSettingsContract> GetSettingsWriter(IUser user)
        {
            var options = PPS8SettingsMigrationManager.GetOptions(GetUser(user));
            var url = "/api/pps/printer/import";
            return new WebApiSettingsWriter<PrinterSettingsContract>(options, url);
        }
    }
}
