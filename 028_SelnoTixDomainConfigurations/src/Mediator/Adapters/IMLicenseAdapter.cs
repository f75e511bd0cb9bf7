/*
 * Internal contract that lists licensed users and returns the IUserLicense for a given user.
 */
using System.Collections.Generic;
using ASInterfaces.UserInterfaces;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.Configurations.Mediator.Adapters
{
    internal interface IMLicenseAdapter
    {
        IEnumerable<IUser> GetLicensedUsers();
        IUserLicense GetUserLicense(IUser user);
    }
}
