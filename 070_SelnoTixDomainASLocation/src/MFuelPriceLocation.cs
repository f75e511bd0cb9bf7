/*
 * Two fuel price locations. MFuelPriceLocation is a valid current-user location, and
 * MFuelPriceDefaultLocation is a default wrapper around a shared corporate location for the
 * account, created only through Create.
 */
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASLocation
{
    /// <summary>
    /// Inherits global, shared and configuration as false from MCurrentUserLocation.
    /// </summary>
    public class MFuelPriceLocation : MCurrentUserLocation
    {
        public override bool IsDefaultLocation
        {
            get { return false; }
        }

        public override bool IsComplexLocation
        {
            get { return false; }
        }

        public override bool IsValid
        {
            get { return true; }
        }

        public MFuelPriceLocation()
        {
        }
    }

    /// <summary>
    /// Every flag is a constant: default, user and valid are true; global, shared, complex and
    /// configuration are false, whatever the wrapped location says.
    /// </summary>
    public class MFuelPriceDefaultLocation : MDefaultLocation
    {
        /// <summary>
        /// Private, so Create is the only way to get one.
        /// </summary>
        private MFuelPriceDefaultLocation(IAccount account)
            : base(new MSharedCorporateLocation(account))
        {
        }

        public static MLocation Create(IAccount account)
        {
            return new MFuelPriceDefaultLocation(account);
        }

        public override bool IsDefaultLocation
        {
            get { return true; }
        }

        public override bool IsGlobalLocation
        {
            get { return false; }
        }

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

        public override bool IsValid
        {
            get { return true; }
        }
    }
}
