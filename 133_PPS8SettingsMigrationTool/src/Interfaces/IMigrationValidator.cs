/*
 * Checks whether an account's settings can be migrated and reports any failure with its reason in
 * the result.
 */
using SelnoTix.Business.Configuration;
using SelnoTix.Business.Configuration.Providers;
using SelnoTix.Configuration.Contracts;
using PPS8SettingsMigrationTool.Validator;

namespace PPS8SettingsMigrationTool.Interfaces
{
    public interface IMigrationValidator
    {
        AccountMigrationValidationResult Validate(AccountToMigrate account);
    }
}
