/*
 * A user-defined waypoint whose state and behaviour all come from EWaypoint, tagged with
 * IUserWaypoint.
 */
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.NavigationDatabase.Entity;

public class EUserWaypoint : EWaypoint, IUserWaypoint {
    public EUserWaypoint(IPoint point, string waypointType, int usageType) : base(point, waypointType, usageType) {
    }
}
