''' <summary>
''' Both distance calculators skip NAT and SRS segments unless AllowCalculatingAllSegments is set.
''' </summary>
Public Enum ASType
    Airway = 0
    SRS = 1
    Random = 2
    DCT = 3
    NAT = 4
    AUSOTS = 5
    PACOTS = 6
    ' Names the callers use for the same kinds.
    Awy = Airway
    Normal = Airway
    RND = Random
    Direct = DCT
    Dist = DCT
    NatTrack = NAT
    ORG = NAT
    AusotsTrack = AUSOTS
    PacotsTrack = PACOTS
    ' A leg over a standard route (SID, STAR or airport-to-airport route), as the route converter reads it.
    SID = SRS
    ' Legs the route finder adds: arrival legs, the seed leg of a start route, and a leg to a
    ' temporary user waypoint.
    ARR = 7
    ASt = 8
    atAUTOROUTEWaypointTemp = 10
    ' A leg to a single point with no airway of its own (Fastrouting's routes).
    PointType = 11
End Enum
Public Enum EdgeType
    [Default] = 0
    Parallel = 1
    ASSegment = [Default]
    AutorouteARSegment = Parallel
End Enum
Public Enum NodeType
    [Default] = 0
    Source = 1
    Sink = 2
    Force = 3
    Normal = [Default]
    Ades = Source
    Dest = Sink
    Via = Force
End Enum
Public Enum DBSetting
    Local = 0
    Server = 1
End Enum
''' <summary>
''' Values are explicit and not contiguous: nothing has 18, so CruiseTable is 19.
''' </summary>
Public Enum AwyColumns
    Id = 0
    PtId = 1
    Comp = 2
    MinFl = 3
    MaxFl = 4
    Mea = 5
    Curs = 6
    OneWay = 7
    Icao = 8
    Lat = 9
    Lon = 10
    Direction = 11
    FIR = 12
    Closed = 13
    Weekend = 14
    Number = 15
    RADString = 16
    CDR = 17
    CruiseTable = 19
    NAVId = 20
End Enum
Public Enum AutorouteLimitSetting
    Normal = 0
    Quick = 1
    [Default] = 2
    ' The name the auto-fastrouting wrapper gives the widest search.
    Extensive = [Default]
End Enum

Public Enum AutorouteItemType
    Airport = 0
    Waypoint = 1
    UserDefinedWaypoint = 2
    Navaid = Waypoint
    User = UserDefinedWaypoint
    eUDWP = UserDefinedWaypoint
    ' A point the user picked on the map, and a searched position.
    UserAirspacePoint = 3
    itSearchpoint = 4
End Enum
''' <summary>
''' No member is 0, so an unset value matches neither, and GetDistanceCalculator falls back to
''' great-circle.
''' </summary>
Public Enum AutorouteCalcMethod
    Distance = 1
    CALVELIA = 2
    ' Names the callers use: great circle is the plain distance; time and mixed criteria use the wind.
    gcd = Distance
    GreatCircle = Distance
    Airway = Distance
    eCritDist = Distance
    LOP = Distance
    eCritTime = CALVELIA
    Mixed = CALVELIA
End Enum
