/*
 * Builds a key by joining account name, user name and connection string with hyphens, for example
 * "A-b-c".
 */
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.Airport
{
    public class UserNavDataKeyGenerator
    {
        public static string GetCombinedUserConnectionKey(IUser user, string connectionString)
        {
            return user.CurrentAccount.Name + "-" + user.UserNameString + "-" + connectionString;
        }
    }
}
