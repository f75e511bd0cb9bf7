/*
 * Declares a read-only route position: FIR code, waypoint and airway data, calculated course and
 * three-dimensional coordinate. Every member has only a getter.
 */
using SelnoTix.Utility.ASAviationCodes.ICAO;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFlightPosition
    {
        ICAOFir FirICAOCode { get; }
        IEFlightWayPointData WayPoint { get; }
        IEFlightAirwayData Airway { get; }
        double CalculatedCourse { get; }
        ASSphereCoord3D<double, int> Position { get; }
    }
}
