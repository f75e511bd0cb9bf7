''' <summary>
''' Numbering starts at 1, so an unset MapItemType (0) matches no named kind. Renumbering changes
''' the Integer value every caller receives.
''' </summary>
Public Enum MapItemType As Integer
    AWYFix = 1
    VOR = 2
    NDB = 3
    APT = 4
    Tacan = 5
    RVSM = 6
    AWYSeg = 7
    GridLine = 8
    GreatCircleLine = 9
    RouteLine = 10
    AwyLine = 11
    ZoomCross = 12
    ChartShape = 13
    AirWay = 14
    Shape = 15
    Star = 16
    Sid = 17
    StarPoint = 18
    SidPoint = 19
    FIRShape = 20
    SRS = 21
    ChartPoint = 22
    EropsCircle = 23
    EropsLine = 24
    BullsEye = 25
    MNPSPoint = 26
    UDWP = 27
    RoutePoint = 28
    NFZ = 29
    STAY = 30
    Rwy = 31
    RestrArea = 32
    Chart = 33
    FIR = 34
    Label = 35
    PaxInfo = 36
    VulcAshArea = 37
    ' Names PPSData uses for the kinds above.
    RVSMFix = RVSM
    MNPS = MNPSPoint
    RestrictedArea = RestrArea
    STARData = Star
    ' A fix that is no airway fix proper (type "O" or an MNPS entry/exit), the vector legs to a SID
    ' or STAR, and a plain position.
    SoftFix = 38
    vectortosid = 39
    vectortostar = 40
    Position = 41
    ' Names the map uses: the route stay, SID and STAR items under their older names, and the kinds
    ' only the map draws.
    itmRouteStayItem = STAY
    itmSIDData = Sid
    itmSTAR = Star
    Waypoint = 42
    XCHAR = 43
    transparent = 44
    ETOPS = 45
    NATIONBORDERSHAPE = 46
    LABELSHAPE = 47
    NATIONBORDER = 48
    AWY = 49
    GCTRACK = 50
    TRACK = 51
    ' Names FastRouting uses: the kinds of a chosen point (airport, navaid, airway fix, track point, user
    ' waypoint, oceanic or soft fix, reporting point) and the procedure items of a route.
    Airport = APT
    Navaid = VOR
    TrackPoint = MNPSPoint
    UserDefined = UDWP
    Oceanic = SoftFix
    Reporting = 52
    mitSidData = Sid
    mitStarData = Star
    SID_ITEM = Sid
    STAR_ITEM = Star
    ItemSID = Sid
    ItemRoutePoint = RoutePoint
End Enum
