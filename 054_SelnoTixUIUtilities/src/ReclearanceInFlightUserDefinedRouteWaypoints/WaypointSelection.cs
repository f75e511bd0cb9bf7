namespace SelnoTix.UIUtilities.ReclearanceInFlightUserDefinedRouteWaypoints
{
    /// <summary>
    /// How the user defines the in-flight decision point: a NAV point of the database or a
    /// coordinate. The flight view model names the coordinate PickedOnMap, the dialog Coordinate.
    /// </summary>
    public enum WaypointSelection
    {
        Waypoint,
        Coordinate,
        PickedOnMap = Coordinate
    }
}
