/*
 * Defines license lookups over users: the licensed users of an account, one user's license, or a
 * user-to-license map for an account.
 */
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;
using System.Collections.Generic;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IMUserLicenseManager : IGenericManager
    {
        /// <summary>
        /// The users collection defaults to null, so callers may leave it out.
        /// </summary>
        IEnumerable<IUser> GetLicensedUsers(IAccount account, ICollection<IUser> users = null);
        IUserLicense GetUserLicense(IUser user, bool useInstalledUsers = true);
        IDictionary<IUser, IUserLicense> GetUserLicenses(IAccount account);
    }
}
