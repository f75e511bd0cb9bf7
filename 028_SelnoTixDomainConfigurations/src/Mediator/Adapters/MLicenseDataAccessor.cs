/*
 * Abstract base for license accessors. Its constructor builds one MVerify from the connection
 * string, account, default user, force-update flag and path, plus one MCBUser for the account.
 * Subclasses reach the verifier through licenseVerifier and implement readability, user listing
 * and license lookup.
 */
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.Domain.Configurations.Adapters;

namespace SelnoTix.Domain.Configurations.Mediator.Adapters
{
    internal abstract class MLicenseDataAccessor
    {
        private readonly MVerify r_License;
        private readonly MCBUser r_Users;



        /// <summary>
        /// Both helpers are built eagerly, so constructing any accessor runs the MVerify and
        /// MCBUser constructors with these arguments.
        /// </summary>
        protected MLicenseDataAccessor(string navConnectionString, string ppsAccount, string ppsDefaultUser, bool bForceUpdate, string path)
        {
            r_License = new MVerify(navConnectionString, ppsAccount, ppsDefaultUser, bForceUpdate, path);
            r_Users = new MCBUser(ppsAccount);
        }

        protected string PPSAccount { get { return string.Empty; } }
        protected string PPSDefaultUser { get { return string.Empty; } }
        protected MVerify licenseVerifier { get { return r_License; } }

        public abstract bool IsReadable { get; }
        public abstract System.Collections.Generic.IEnumerable<string> GetValidPPSUsers();
        public abstract global::ASInterfaces.UserInterfaces.IUserLicense GetPPSUserLicense(IUser ppsUser);
        public abstract void GetAllLicenses();
    }
}
