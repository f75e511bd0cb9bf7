/*
 * A configuration location for the account, built only through Create. Despite its name, it
 * reports IsDefaultLocation as false; the only flags that are true are configuration and valid.
 */
using ASInterfaces.UserInterfaces;

using SelnoTix.Domain.ASLocation.Location;

namespace SelnoTix.Domain.ASLocation
{
    public class MEmailDefaultLocation : MConfigurationLocation
    {
        /// <summary>
        /// Private, so Create is the sole entry point; the account is handed unchanged to
        /// MConfigurationLocation.
        /// </summary>
        private MEmailDefaultLocation(IAccount account)
            : base(account)
        {
        }

        public static MLocation Create(IAccount account)
        {
            return new MEmailDefaultLocation(account);
        }

        public override bool IsDefaultLocation
        {
            get { return false; }
        }

        public override bool IsGlobalLocation
        {
            get { return false; }
        }

        public override bool IsUserLocation
        {
            get { return false; }
        }

        public override bool IsSharedCorporateLocation
        {
            get { return false; }
        }

        public override bool IsComplexLocation
        {
            get { return false; }
        }

        public override bool IsConfigurationLocation
        {
            get { return true; }
        }

        public override bool IsValid
        {
            // Fixed true, with no check of the account.
            get { return true; }
        }
    }
}
