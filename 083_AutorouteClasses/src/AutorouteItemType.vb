Public Enum AutorouteItemType
    ''' <summary>
    ''' Values start at 0, so an unset AutorouteItemType field reads as Airport.
    ''' </summary>
    Airport = 0
    Waypoint = 1
    UserDefinedWaypoint = 2
    ' A point the user picked on the map.
    UserAirspacePoint = 3
End Enum
