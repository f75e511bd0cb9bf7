/*
 * A map-enabled route point. It has name, point id, airway and position, current and from/to FIR,
 * flight level as a string, integer fuel flow per hour and variation, and extra display and
 * waypoint info.
 */
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IERoutePoint : IMapEnabledItem
    {
        string AdditionalDisplayInfo { get; set; }
        string AirwayId { get; set; }
        /// <summary>
        /// These display values are read-only, next to the settable Position and Name.
        /// </summary>
        ICoordinate DisplayCoordinate { get; }
        string DisplayName { get; }
        string FIR { get; set; }
        string FlightLevel { get; set; }
        string FromFIR { get; set; }
        int FuelFlowPerHour { get; set; }
        string Name { get; set; }
        string PointId { get; set; }
        ASPoint Position { get; set; }
        string ToFIR { get; set; }
        int Variation { get; set; }
        string WaypointInfo { get; set; }
    }
}
