/*
 * An interpolated cruise profile named by cost index, so an Index of 35 shows as CI 35.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.Aircraft.Entity.Profiles
{
    public class EInterpolatedCostIndexProfile : EInterpolatedCruiseProfile
    {

        #region Constructors

        public EInterpolatedCostIndexProfile(IEAircraftCruiseProfile profile1, IEAircraftCruiseProfile profile2, int machIndex)
            : base(profile1, profile2, machIndex)
        {
        }

        public override string Name => "CI " + Index;
        #endregion
    }
}
