''' <summary>Types of navaids</summary>
Public Enum NavType
    ''' <summary>VHF omni-reference antenna</summary>
    VOR

    ''' <summary>VOR and DME at the same ground location</summary>
    VORDME

    ''' <summary>Distance Measuring Equipment</summary>
    DME

    ''' <summary>Non-directional Beacon</summary>
    NDB

    ''' <summary>A military VORDME</summary>
    TACAN

    ''' <summary>Waypoint</summary>
    WAYPOINT
End Enum
