/*
 * Shared helpers for the settings migration handlers: converting an IUser to a User, and checking
 * that an account is complete before a setting-specific validator runs. ValidateAccount checks in
 * a fixed order and returns the first failure, with the setting name in its message.
 */
using ASInterfaces.UserInterfaces;
using PPS8SettingsMigrationTool.ExtensionMethods;
using PPS8SettingsMigrationTool.Validator;
using System.Linq;
using SelnoTix.Business.Configuration;
using SelnoTix.Business.Configuration.Providers;
using SelnoTix.Configuration.Contracts;

namespace PPS8SettingsMigrationTool.MigrationHandler
{
    public abstract class BaseMigrationHandler
    {
        /// <summary>
        /// A null user passes through as null without calling UserAccountHelper.ConvertUser.
        /// </summary>
        protected User GetUser(IUser user)
        {
            return user == null ? null : UserAccountHelper.ConvertUser(user);
        }
        
        /// <summary>
        /// Checks in order that the account is present, that both Name and IcaoIdentifier are
        /// non-empty, that RegisteredUsers is not null, and that there is at least one registered
        /// user. The null check has to come before Any(), which would throw on null.
        /// </summary>
        protected AccountMigrationValidationResult ValidateAccount(AccountToMigrate accountToMigrate, Settings setting)
        {
            if (accountToMigrate == null)
            {
                return new AccountMigrationValidationResult
                {
                    IsSuccess = false,
                    Error = "Could not validate migration of setting: " + setting + " for this account. Reason: AccountToMigrate is missing."
                };
            }
            if (string.IsNullOrEmpty(accountToMigrate.Name) || string.IsNullOrEmpty(accountToMigrate.IcaoIdentifier))
            {
                return new AccountMigrationValidationResult
                {
                    IsSuccess = false,
                    Error = "Could not validate migration of setting: " + setting + " for this account. Reason: Account is not set for AccountToMigrate."
                };
            }
            // Both name parts are known from here on, so NameAndIcaoIdentifier yields the
            // Name-IcaoIdentifier form in these messages.
            if (accountToMigrate.RegisteredUsers == null)
            {
                return new AccountMigrationValidationResult
                {
                    IsSuccess = false,
                    Error = "Could not validate migration of setting: " + setting + " for this account " + accountToMigrate.NameAndIcaoIdentifier() + "). Reason: Users for AccountToMigrate is missing."
                };
            }
            if (!accountToMigrate.RegisteredUsers.Any())
            {
                return new AccountMigrationValidationResult
                {
                    IsSuccess = false,
                    Error = "Could not validate migration of setting: " + setting + " for this account " + accountToMigrate.NameAndIcaoIdentifier() + "). Reason: AccountToMigrate has no users."
                };
            }
            // Success carries no error text.
            return new AccountMigrationValidationResult { IsSuccess = true };
        }
    }
}
