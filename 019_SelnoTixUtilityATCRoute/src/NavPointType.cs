using System;

namespace SelnoTix.Utility.ATCRoute
{
    /// <summary>
    /// Enum for define the type of waypoints used
    /// </summary>
    public enum NavPointType
    {
        VHF,
        Waypoint,
        NDB,
        Terminal,
        Unknown,
        UserDefined
    }

    /// <summary>
    /// Enum for define the source of waypoints
    /// </summary>
    public enum NavPointSource
    {
        Waypoint,
        WaypointEx,
        SIDPoint,
        STARPoint,
        Absolute,
        Airway,
        AirwayConnectorPoint,
        Departure,
        Destination,
        Unknown
    }
}
