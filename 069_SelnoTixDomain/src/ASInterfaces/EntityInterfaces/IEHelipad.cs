/*
 * Describes a helipad by its read-only diameter.
 */
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEHelipad
    {
        ASLength Diameter { get; }
    }
}
