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
        // the types that the oceanic track parser gives the points of NavLookup's look-up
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
        // the sources that the oceanic track parser gives the points of NavLookup's look-up
        StandardSar, CustomSar, LocalSar, Nav, Nav1, Nav2, PseudoNamed, Predefined, UserDefined
    }
}
