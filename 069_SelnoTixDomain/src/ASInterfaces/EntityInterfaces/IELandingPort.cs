/*
 * Base shape of a landing site: a read-only name and elevation and a settable spherical reference
 * position. IERunway extends it.
 */
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IELandingPort
    {
        ASLength ElevatedPosition { get; }

        string LandingportName { get; }

        ISphericalCoordinate ReferencePosition { get; set; }
    }
}
