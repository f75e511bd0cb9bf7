/*
 * Default location over a shared corporate location for the account, created through Create.
 * Although the base gets LocationType.Shared, the overrides report only default and valid as true.
 */
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASLocation
{
    public class MViaNotViaDefaultLocation : MDefaultBaseLocation
    {
        /// <summary>
        /// Protected, so subclasses can extend it; Create returns a new instance per call.
        /// </summary>
        protected MViaNotViaDefaultLocation(IAccount account)
            : base(new MSharedCorporateLocation(account), LocationType.Shared)
        {
        }

        public static MLocation Create(IAccount account)
        {
            return new MViaNotViaDefaultLocation(account);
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
        /// False despite the Shared type, whose MDefaultBaseLocation answer this replaces.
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
