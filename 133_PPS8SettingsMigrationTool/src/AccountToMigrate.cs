/*
 * Wraps one registry account with the users registered to it, and carries the settings and
 * validation result that are attached during migration. Name and IcaoIdentifier read through the
 * wrapped account and yield null when it is null. HasAnyRegisteredMasterUsers hands this object to
 * UserAccountHelper, which scans RegisteredUsers.
 */
using System.Collections.Generic;
using ASInterfaces.UserInterfaces;
using PPS8SettingsMigrationTool.Validator;

namespace PPS8SettingsMigrationTool
{
    public class AccountToMigrate
    {
        public AccountToMigrate(IAccount account, IEnumerable<IUser> registeredUsers)
        {
            this.Account = account;
            this.RegisteredUsers = registeredUsers;
        }

        public string Name => this.Account?.Name;
        public string IcaoIdentifier => this.Account?.ICAO_ID;

        /// <summary>
        /// Kept private so callers see only the name and ICAO identifier, not the whole account
        /// object.
        /// </summary>
        private IAccount Account { get; }
        public IEnumerable<IUser> RegisteredUsers { get; }
        public IEnumerable<SettingToMigrate> Settings { get; set; }
        public AccountMigrationValidationResult ValidationResult { get; set; }

        public bool HasAnyRegisteredMasterUsers()
        {
            return UserAccountHelper.AreThereAnyMasterUsersForThisAccount(this);
        }
    }
}
