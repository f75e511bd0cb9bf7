/*
 * Loads accounts and users from the registry and pairs each account with its users as
 * AccountToMigrate objects. GetAccountsToMigrate reloads both dictionaries on every call. It then
 * looks up each account's users by numeric AccountId, and an account without users gets an empty
 * list.
 */
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.Configurations.Adapters;
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.Domain.Users;
using SelnoTix.Foundation.ConfigurationsFoundation;

namespace PPS8SettingsMigrationTool
{
    public class UserAccountManager
    {
        /// <summary>
        /// Keyed by ICAO_ID, so two registry accounts with the same ICAO_ID leave only the later
        /// one.
        /// </summary>
        private Dictionary<string, EAccount> registeredAccounts;
        /// <summary>
        /// Keyed by the numeric account id taken from each user's CurrentAccount value.
        /// </summary>
        private Dictionary<long, List<ASInterfaces.UserInterfaces.IUser>> registeredUsers;

        public IEnumerable<AccountToMigrate> GetAccountsToMigrate()
        {
            // Must run first, because GetUsersForAccount reads registeredUsers, which is only
            // filled here.
            InitializedRegisteredAccUsers();

            var accounts = new List<AccountToMigrate>();

            if (this.registeredAccounts == null || this.registeredAccounts.Any() == false)
            {
                return accounts;
            }

            foreach (var account in this.registeredAccounts.Values)
            {
                if (account == null)
                {
                    continue;
                }

                var accountUsers = GetUsersForAccount(account);

                var accountToMigrate = new AccountToMigrate(account, accountUsers);

                accounts.Add(accountToMigrate);
            }

            return accounts;
        }

        private IEnumerable<ASInterfaces.UserInterfaces.IUser> GetUsersForAccount(EAccount account)
        {
            var accountUsers = new List<ASInterfaces.UserInterfaces.IUser>();

            if (account == null)
            {
                return accountUsers;
            }

            // Does a linear scan instead of a key lookup and returns the stored list itself.
            // Adding to it would therefore change the manager's copy.
            foreach (var user in this.registeredUsers)
            {
                if (account.AccountId == user.Key)
                {
                    return user.Value;
                }
            }

            return accountUsers;
        }

        private void InitializedRegisteredAccUsers()
        {
            // Each registry subkey's Name must parse as a long, because it becomes the AccountId
            // for accounts and the user id for users. A non-numeric name throws FormatException.
            var mRegistrySettingsAdapter = new MRegistrySettingsAdapter();

            this.registeredAccounts = new Dictionary<string, EAccount>();

            foreach (var settingsTree in mRegistrySettingsAdapter.GetAccountsFromRegistry())
            {
                // Flag values count as true only when they are exactly "1". A missing value
                // defaults to "" and so reads as false.
                var account = new EAccount
                {
                    ICAO_ID = settingsTree.GetValue("ICAO_ID", ""),
                    Path = settingsTree.GetValue("Path", ""),
                    Name = settingsTree.GetValue("Name", ""),
                    EnableAlternateFilingAccount = settingsTree.GetValue("EnableAlternateFilingAccount", "") == "1",
                    AccountId = long.Parse(settingsTree.Name),
                    IsActiveAutoUploadAccount = settingsTree.GetValue("ActiveAutoUploadAccount", "") == "1"
                };

                registeredAccounts[account.ICAO_ID] = account;
            }

            var userSettings = mRegistrySettingsAdapter.GetUsersFromRegistry();

            this.registeredUsers = new Dictionary<long, List<ASInterfaces.UserInterfaces.IUser>>();

            foreach (var userSetting in userSettings)
            {
                // Users whose CurrentAccount is missing or not numeric are skipped and never reach
                // any account.
                if (long.TryParse(userSetting.GetValue("CurrentAccount", ""), out var currentAccount) == false)
                {
                    continue;
                }

                // When no account has this id, FirstOrDefault returns a default pair whose Value
                // is null. The user is still created, with a null account.
                var currentAccountForUsers = registeredAccounts
                    .FirstOrDefault((a) => a.Value.AccountId == currentAccount)
                    .Value;

                var user = new EUser(
                    long.Parse(userSetting.Name), 
                    new EUserName(userSetting.GetValue("UserName", "")),
                    userSetting.GetValue("Password", ""), 
                    currentAccountForUsers
                    );

                // Groups users by account id, creating the list on the first user for that
                // account.
                if (this.registeredUsers.ContainsKey(currentAccount))
                {
                    registeredUsers[currentAccount].Add(user);
                }
                else
                {
                    registeredUsers[currentAccount] = new List<ASInterfaces.UserInterfaces.IUser>() {user};
                }
            }
        }
    }
}
