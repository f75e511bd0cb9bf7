/*
 * An interpolated cruise profile named by Mach index, so an Index of 78 shows as M.78.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.Aircraft.Entity.Profiles
{
    public class EInterpolatedMachProfile : EInterpolatedCruiseProfile
    {

        #region Constructors

        public EInterpolatedMachProfile(IEAircraftCruiseProfile profile1, IEAircraftCruiseProfile profile2, int machIndex)
            : base(profile1, profile2, machIndex)
        {
        }

        public override string Name => "M."+ Index;
        #endregion
    }
}
