/*
 * A landing port with a read-only length and bearing; IELandingportList returns these for its
 * runway queries.
 */
using SelnoTix.Utility.ASGeometry.Primitives.Angles;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IERunway : IELandingPort
    {
        ASLength Length { get; }
        ASAngle Bearing { get; }
    }
}
