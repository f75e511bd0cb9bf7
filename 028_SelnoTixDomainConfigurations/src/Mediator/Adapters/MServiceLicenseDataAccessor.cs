/*
 * Concrete license accessor. It reports readability from the verifier's IsAccessible and builds an
 * EUserLicense for a user from the verifier's licensed modules and license code: price-calculation
 * flag, maximum weight and geographic coverage.
 */
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.Configurations.Adapters;
using SelnoTix.Domain.Configurations.Entity.Users;

namespace SelnoTix.Domain.Configurations.Mediator.Adapters
{
    internal class MServiceLicenseDataAccessor : MLicenseDataAccessor
    {
        internal MServiceLicenseDataAccessor(string navConnectionString, string ppsAccount, string ppsDefaultUser,
                                             bool bForceUpdate, string path) :
            base(navConnectionString, ppsAccount, ppsDefaultUser, bForceUpdate, path)
        {
        }

        public override bool IsReadable
        {
            get { return licenseVerifier.IsAccessible; }
        }

        public override System.Collections.Generic.IEnumerable<string> GetValidPPSUsers()
        {
            return null;
        }

        /// <summary>
        /// The license data comes from getLicenseVerifier, which is virtual, so a subclass decides
        /// which MVerify supplies it. The code's MaxWeight is taken as pounds, so a value of 5000
        /// becomes 5000 lb.
        /// </summary>
        public override global::ASInterfaces.UserInterfaces.IUserLicense GetPPSUserLicense(IUser ppsUser)
        {
            var license = getLicenseVerifier();
            var users = getUserVerifier(ppsUser.UserName.AccountPrefix);
            return new EUserLicense(
                ppsUser, license.LicensedModules, license.Code.PriceCalc,
                Utility.ASUnits.ASMass.ASMass.Create<Utility.ASUnits.ASMass.Pound>(license.Code.MaxWeight),
                license.Code.GeoCoverage);
        }

        public override void GetAllLicenses()
        {
        }

        /// <summary>
        /// These overridable hooks are where subclasses choose the verifier and user source; by
        /// default they return the shared verifier and null.
        /// </summary>
        protected virtual MVerify getLicenseVerifier() { return licenseVerifier; }
        protected virtual MCBUser getUserVerifier(string user) { return null; }
    }
}
