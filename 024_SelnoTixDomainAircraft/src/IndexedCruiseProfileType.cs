/*
 * Lists the two kinds of indexed cruise profile: cost index and Mach.
 */
namespace SelnoTix.Domain.Aircraft
{
    public enum IndexedCruiseProfileType
    {
        CostIndex,
        Mach,
    }
}
