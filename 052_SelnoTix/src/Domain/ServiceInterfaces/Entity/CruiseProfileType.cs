/*
 * Names five cruise profile kinds, numbered 0 to 4 in declaration order; the last five members are
 * aliases equal to the first five.
 */
namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    public enum CruiseProfileType
    {
        MachIndexedProfile,
        CostIndexedProfile,
        NonIndexedProfile,
        InterpolatedMachProfile,
        InterpolatedIndexProfile,
        MachIndexed = MachIndexedProfile,
        CostIndexed = CostIndexedProfile,
        NonIndexed = NonIndexedProfile,
        MachInterpolated = InterpolatedMachProfile,
        CostInterpolated = InterpolatedIndexProfile
    }
}
