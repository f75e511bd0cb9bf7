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
        UserDefined,
        // the types that 130 gives the points of 129's look-up
        Airport,
        FlightLevelChange,
        Position,
        SpeedChange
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
        Unknown,
        // the sources that 130 gives the points of 129's look-up
        StandardSar, CustomSar, LocalSar, Nav, Nav1, Nav2, PseudoNamed, Predefined, UserDefined
    }
}
