/*
 * Default location for fuel rules that wraps a shared corporate location for the account. Default,
 * user and valid are fixed true; global, shared, complex and configuration are fixed false.
 */
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASLocation
{
    public class MFuelRulesDefaultLocation : MDefaultLocation
    {
        /// <summary>
        /// Private; obtain instances through Create, which returns them as MLocation.
        /// </summary>
        private MFuelRulesDefaultLocation(IAccount account)
            : base(new MSharedCorporateLocation(account))
        {
        }

        public static MLocation Create(IAccount account)
        {
            return new MFuelRulesDefaultLocation(account);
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
        /// Constant true, not forwarded to the wrapped shared location as MDefaultLocation would
        /// do.
        /// </summary>
        public override bool IsValid
        {
            get { return true; }
        }
    }
}
