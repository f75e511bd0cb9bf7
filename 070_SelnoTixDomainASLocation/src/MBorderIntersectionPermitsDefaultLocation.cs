/*
 * Default location for border intersection permits that wraps a shared corporate location for the
 * account. Every flag is a constant: default, user and valid are true; global, shared,
 * configuration and complex are false.
 */
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASLocation
{
    public class MBorderIntersectionPermitsDefaultLocation : MDefaultLocation
    {
        /// <summary>
        /// Private, so Create is the only way in, and it returns the instance as an MLocation.
        /// </summary>
        private MBorderIntersectionPermitsDefaultLocation(IAccount account)
            : base(new MSharedCorporateLocation(account))
        {
        }

        public static MLocation Create(IAccount account)
        {
            return new MBorderIntersectionPermitsDefaultLocation(account);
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

        public override bool IsConfigurationLocation
        {
            get { return false; }
        }

        public override bool IsComplexLocation
        {
            get { return false; }
        }

        /// <summary>
        /// Constant true, so a wrapped location that reports itself invalid does not change this
        /// answer.
        /// </summary>
        public override bool IsValid
        {
            get { return true; }
        }
    }
}
