/*
 * Default location for index data that wraps a shared corporate location for the account. Its
 * flags are constants: default, user and valid are true; global, shared, complex and configuration
 * are false.
 */
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASLocation
{
    public class MIndexDefaultLocation : MDefaultLocation
    {
        /// <summary>
        /// Private, so Create is the only entry point; it returns the wrapper as an MLocation.
        /// </summary>
        private MIndexDefaultLocation(IAccount account)
            : base(new MSharedCorporateLocation(account))
        {
        }

        public static MLocation Create(IAccount account)
        {
            return new MIndexDefaultLocation(account);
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

        /// <summary>
        /// Fixed true, so the wrapped location's validity has no effect here.
        /// </summary>
        public override bool IsValid
        {
            get { return true; }
        }

        public override bool IsConfigurationLocation
        {
            get { return false; }
        }
    }
}
