/*
 * Describes a user by id, a name object and a name string, the password in plain and encoded form,
 * the current account and a license. Users can be ordered and tested for equality against each
 * other.
 */
using SelnoTix.Utility.ASIoUtility;
using System;
using System.Security;

namespace ASInterfaces.UserInterfaces
{
    public interface IUser : IComparable<IUser>, IEquatable<IUser>
    {
        long Id { get; set; }
        IUserName UserName { get; }
        string Password { get; }
        string UserNameString { get; }
        IAccount CurrentAccount { get; set; }
        IUserLicense UserLicense { get; }
        bool IsValid { get; }
        string EncodedPassword { get; }
    }
}
