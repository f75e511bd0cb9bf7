/*
 * Defines two location types for standard alternates. MStandardAlternateLocation is a current-user
 * location that is always valid and is neither default nor complex.
 * MStandardAlternateDefaultLocation wraps a shared corporate location for a given account. It
 * reports default but not global, user or shared, and is always valid, so
 * MStandardAlternateLocator recurses on its wrapped location.
 */
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASLocation.Address;
using SelnoTix.Domain.ASLocation.Location;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Legacy;
using SelnoTix.Utility.ASIoUtility;

namespace SelnoTix.Domain.ASLocation
{
    public class MStandardAlternateLocation : MCurrentUserLocation
    {
        public override bool IsDefaultLocation
        {
            get
            {
                return false;
            }
        }

        public override bool IsComplexLocation
        {
            get
            {
                return false;
            }
        }

        public override bool IsValid
        {
            get
            {
                return true;
            }
        }
    }

    public class MStandardAlternateDefaultLocation : MDefaultBaseLocation
    {
        /// <summary>
        /// Protected, so instances come only from Create or subclasses. The account goes to the
        /// wrapped shared location, with LocationType.Shared passed alongside it.
        /// </summary>
        protected MStandardAlternateDefaultLocation(IAccount account)
            : base(new MSharedCorporateLocation(account), LocationType.Shared)
        {
        }

        /// <summary>
        /// Returns the base MLocation type, so callers who need the concrete type must cast.
        /// </summary>
        public static MLocation Create(IAccount account)
        {
            return new MStandardAlternateDefaultLocation(account);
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
            get
            {
                return false;
            }
        }

        public override bool IsUserLocation
        {
            get
            {
                return false;
            }
        }

        public override bool IsSharedCorporateLocation
        {
            get
            {
                return false;
            }
        }

        public override bool IsComplexLocation
        {
            get
            {
                return false;
            }
        }

        public override bool IsValid
        {
            get
            {
                return true;
            }
        }
    }
}
