/*
 * Ties a legacy reader and a validator to one Settings value. Validate reports whether an account
 * can be migrated, and Migrate moves its settings and returns success or an error.
 */
using SelnoTix.Business.Configuration;
using SelnoTix.Business.Configuration.Providers;
using SelnoTix.Configuration.Contracts;
using PPS8SettingsMigrationTool.Validator;

namespace PPS8SettingsMigrationTool.Interfaces
{
    public interface IMigrationHandler
    {
        ILegacySettingsDataReader LegacyDataReader { get; }
        IMigrationValidator MigrationValidator { get; }
        Settings Setting { get; }
        AccountMigrationValidationResult Validate(AccountToMigrate accountToMigrate);
        AccountMigrationResult Migrate(AccountToMigrate accountToMigrate);
    }
}
