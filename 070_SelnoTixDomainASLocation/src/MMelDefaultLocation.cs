/*
 * Default location that wraps a shared corporate location for the account. Its flags never change:
 * default, user and valid are true; global, shared, complex and configuration are false.
 */
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASLocation
{
    public class MMelDefaultLocation : MDefaultLocation
    {
        /// <summary>
        /// Private; Create builds the shared corporate location and this wrapper and returns it as
        /// an MLocation.
        /// </summary>
        private MMelDefaultLocation(IAccount account)
            : base(new MSharedCorporateLocation(account))
        {
        }

        public static MLocation Create(IAccount account)
        {
            return new MMelDefaultLocation(account);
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
        /// Always true, instead of asking the wrapped location as MDefaultLocation does.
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
