/*
 * Default location over a shared corporate location for the account, built through Create. The
 * base gets LocationType.Shared, but the overrides below turn the shared flag off, so only
 * IsDefaultLocation and IsValid report true.
 */
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASLocation
{
    public class MAdditionalProcedureDistancesDefaultLocation : MDefaultBaseLocation
    {
        /// <summary>
        /// Protected rather than private, so subclasses may build on it; Create is the public path.
        /// </summary>
        protected MAdditionalProcedureDistancesDefaultLocation(IAccount account)
            : base(new MSharedCorporateLocation(account), LocationType.Shared)
        {
        }

        public static MLocation Create(IAccount account)
        {
            return new MAdditionalProcedureDistancesDefaultLocation(account);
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
        /// False even though the base was given the Shared type, which would have made
        /// MDefaultBaseLocation report true.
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
