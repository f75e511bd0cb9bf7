/*
 * Wraps a shared corporate location built from the account in a default location whose flags are
 * constants: default, user and valid are true, the rest false.
 */
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASLocation
{
    public class MATCRemarksDefaultLocation : MDefaultLocation
    {
        /// <summary>
        /// Private constructor, so callers go through Create, which returns the object typed as
        /// MLocation.
        /// </summary>
        private MATCRemarksDefaultLocation(IAccount account)
            : base(new MSharedCorporateLocation(account))
        {
        }

        public static MLocation Create(IAccount account)
        {
            return new MATCRemarksDefaultLocation(account);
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

        /// <summary>
        /// Fixed true, so validity no longer follows the wrapped shared location as it would in
        /// MDefaultLocation.
        /// </summary>
        public override bool IsValid
        {
            get { return true; }
        }
    }
}
