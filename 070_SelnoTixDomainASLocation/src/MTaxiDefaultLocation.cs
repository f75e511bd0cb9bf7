/*
 * Default location for taxi data wrapping a shared corporate location for the account. Default,
 * user and valid are constant true; global, shared, complex and configuration are constant false.
 */
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASLocation
{
    public class MTaxiDefaultLocation : MDefaultLocation
    {
        /// <summary>
        /// Private; callers must use Create, which returns the wrapper as an MLocation.
        /// </summary>
        private MTaxiDefaultLocation(IAccount account)
            : base(new MSharedCorporateLocation(account))
        {
        }

        public static MLocation Create(IAccount account)
        {
            return new MTaxiDefaultLocation(account);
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
        /// Fixed true, so validity does not depend on the wrapped location.
        /// </summary>
        public override bool IsValid
        {
            get { return true; }
        }
    }
}
