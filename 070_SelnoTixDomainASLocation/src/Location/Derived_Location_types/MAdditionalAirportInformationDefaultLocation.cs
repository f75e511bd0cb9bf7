using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASLocation.Location.Derived_Location_types
{
    /// <summary>
    /// Default location for additional airport information, wrapping a shared corporate location
    /// for the account with the Shared location type.
    /// </summary>
    public class MAdditionalAirportInformationDefaultLocation : MDefaultBaseLocation
    {
        // You do not create this location directly.
        // Instead you must use the static factory function (below)
        protected MAdditionalAirportInformationDefaultLocation(IAccount account)
            : base(new MSharedCorporateLocation(account), LocationType.Shared)
        {
        }

        /// <summary>
        /// Create a default location object
        /// </summary>
        /// <param name="account">Account of user we are creating the location for</param>
        /// <returns>The default location for this account (if user has defaults, otherwise corporate defaults)</returns>
        public static MLocation Create(IAccount account)
        {
            // The account is only passed into the shared corporate location; it is not checked for
            // null here.
            return new MAdditionalAirportInformationDefaultLocation(account);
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
        /// Returns false, unlike the fuel and RAIM default locations, which report true.
        /// </summary>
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

        /// <summary>
        /// Always valid, whether or not the account is null.
        /// </summary>
        public override bool IsValid { get { return true; } }

    }
}
