/*
 * Service license accessor whose getLicenseVerifier override returns the MVerify built in the base
 * constructor. Everything else, including GetPPSUserLicense, comes from
 * MServiceLicenseDataAccessor.
 */
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.Configurations.Adapters;
using SelnoTix.Domain.Configurations.Entity.Users;

namespace SelnoTix.Domain.Configurations.Mediator.Adapters
{
    internal class MCachedLicenseDataAccessor : MServiceLicenseDataAccessor
    {
        internal MCachedLicenseDataAccessor(string navConnectionString, string ppsAccount, string ppsDefaultUser,
            bool bForceUpdate, string path) :
            base(navConnectionString, ppsAccount, ppsDefaultUser, bForceUpdate, path)
        {
        }

        protected override MVerify getLicenseVerifier()
        {
            return licenseVerifier;
        }

    }
}
