using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASLocation.Location.Derived_Location_types
{
    /// <summary>
    /// Default location for RAIM settings, wrapping a shared corporate location for the account.
    /// </summary>
    public class MRaimSettingsDefaultLocation : MDefaultLocation
    {
        // You do not create this location directly.
        // Instead you must use the static factory function (below)
        private MRaimSettingsDefaultLocation(IAccount account)
            : base(new MSharedCorporateLocation(account))
        {
        }

        /// <summary>
        /// Create a default location object
        /// </summary>
        /// <param name="account">Account of user we are creating the location for</param>
        /// <returns>The default location for this account (if user has defaults, otherwise corporate defaults)</returns>
        public static MLocation Create(IAccount account)
        {
            // The account is not checked for null here.
            return new MRaimSettingsDefaultLocation(account);
        }

        public override bool IsDefaultLocation
        {
            get
            {
                return true;
            }
        }

        public override bool IsGlobalLocation
        {
            get { return false; }
        }

        /// <summary>
        /// Reports both default and user flags as true, so filters testing either will match this
        /// location.
        /// </summary>
        public override bool IsUserLocation
        {
            get { return true; }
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
            get { return false; }
        }

        /// <summary>
        /// Always valid, regardless of the account passed to Create.
        /// </summary>
        public override bool IsValid { get { return true; } }

    }
}
