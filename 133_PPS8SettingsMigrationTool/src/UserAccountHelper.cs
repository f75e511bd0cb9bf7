/*
 * Static helpers that examine an AccountToMigrate's users and turn a legacy user into the user
 * object needed to call the configuration Web API. Master-user detection scans every registered
 * user's name. ConvertUser decodes the stored password and binds the user to an account rebuilt
 * from its ICAO identifier.
 */
using System;
using System.Linq;
using System.Text;
using SelnoTix.Business.Configuration;
using ASInterfaces.UserInterfaces;

namespace PPS8SettingsMigrationTool
{
    public class UserAccountHelper
    {
        /// <summary>
        /// Kept in upper case because IsMasterUser upper-cases the user name before comparing
        /// against it.
        /// </summary>
        public const string MasterUserUpperCaseString = "MASTERUSER";

        public static bool AreThereAnyMasterUsersForThisAccount(AccountToMigrate account)
        {
            if (account == null)
            {
                return false;
            }

            // A null account, a null user list or an empty list all give false. Any() stops at the
            // first master user it finds.
            return account.RegisteredUsers?.Any(r => IsMasterUser(r)) ?? false;
        }

        private static bool IsMasterUser(IUser user)
        {
            if (user == null)
            {
                return false;
            }

            // Upper-casing first makes the match case-insensitive, so "masterUser2" becomes
            // "MASTERUSER2" and matches. A null UserNameString would throw here.
            return user.UserNameString.ToUpperInvariant().Contains(MasterUserUpperCaseString);
        }

        public static string DecodePassword(string password)
        {
            // A leading "#" marks a Base64-encoded password. Anything else is returned as stored.
            // A null password throws at StartsWith.
            if (!password.StartsWith("#"))
            {
                return password;
            }

            password = password.Substring(1);
            // Convert.FromBase64String throws FormatException if the text after "#" is not valid
            // Base64. The resulting bytes are read as UTF-8.
            var encoded = Convert.FromBase64String(password);
            return Encoding.UTF8.GetString(encoded);
        }

        public static IUser GetUserFromAccount(AccountToMigrate account)
        {
            if (account == null)
            {
                throw new ArgumentException("Account is missing");
            }

            if (account.RegisteredUsers == null)
            {
                throw new ArgumentException("Registered user for account is missing");
            }

            if (account.RegisteredUsers.Any() == false)
            {
                throw new ArgumentException("Account does not have any registered users");
            }

            // The first user in enumeration order is used. When several users exist, which one is
            // chosen depends on the order of the list.
            return account.RegisteredUsers.First();
        }

        public static User ConvertUser(IUser user)
        {
            if (user == null)
            {
                throw new ArgumentException("User is missing");
            }

            // Throws if the user has no CurrentAccount. The new Account carries only the ICAO
            // identifier.
            var account = new Account(user.CurrentAccount.ICAO_ID);
            return new User(user.UserNameString, DecodePassword(user.Password), account);
        }
    }
}
