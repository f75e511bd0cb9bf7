/*
 * Default location over a shared corporate location for the account, built through Create. The
 * base is given LocationType.Shared, but the overrides set every type flag false, so only
 * IsDefaultLocation and IsValid are true.
 */
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASLocation
{
    public class MSIDSTARAvailabilityDefaultLocation : MDefaultBaseLocation
    {
        /// <summary>
        /// Protected, so subclasses can reuse it; Create is the public way in.
        /// </summary>
        protected MSIDSTARAvailabilityDefaultLocation(IAccount account)
            : base(new MSharedCorporateLocation(account), LocationType.Shared)
        {
        }

        public static MLocation Create(IAccount account)
        {
            return new MSIDSTARAvailabilityDefaultLocation(account);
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
            get { return false; }
        }

        /// <summary>
        /// False even though the Shared type given to the base would make MDefaultBaseLocation
        /// report true.
        /// </summary>
        public override bool IsSharedCorporateLocation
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
    }
}
