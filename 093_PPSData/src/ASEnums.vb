Public Enum ToolTipArea
    Small = 2
    Medium = 10
    Large = 25
End Enum

Public Enum StartupMode
    SQL = 0
    PPSFile = 1
End Enum

Public Enum CalcMethod
    ''' <summary>
    ''' Numbering starts at 1, so an unset value of 0 is not a named member.
    ''' </summary>
    Distance = 1
    CALVELIA = 2
End Enum

''' <summary>
''' Possible FP types
''' </summary>
Public Enum FPLMessageType
    FPL = 0
    DLA = 1
    CNL = 2
    CHG = 3
    ACK = 4
    REJ = 5
    SAM = 6
    SRM = 7
    RRP = 8
End Enum

''' <summary>
''' Method to get routing data
''' </summary>
''' <remarks>
''' RWYLoadMethod.Binary: load from binary T3 file
''' </remarks>
Public Enum RWYLoadMethod
    ''' <summary>
    ''' Numbering starts at 1, so an unset value of 0 is not a named member.
    ''' </summary>
    Binary = 1
    Serialized = 2
    Vista = 3
End Enum

''' <summary>
''' ETOPS Type of calculation
''' </summary>
Public Enum ETOPSType
    ''' <summary>
    ''' No explicit values are given, so these are 0, 1 and 2 in declaration order. Inserting a
    ''' member shifts all later values.
    ''' </summary>
    Min0
    Min1
    Min2
    ' The area kinds the map draws, and the rings of the aircraft's first, second and third
    ' ETOPS certification that it draws as them.
    EROPS
    ELOPS
    CDA
    OneToETOPS120 = EROPS
    OneToETOPS120Max = ELOPS
    ETOPS120 = CDA
End Enum

''' <summary>
''' Fast Routing Mode
''' </summary>
Public Enum FastroutingMode
    Normal = 0
    ShowAirway = 1
    ShowRoute = 2
    ' The modes FastRouting and its map start in.
    Fastrouting = 3
    Direct = 4
    Viewer = 5
    PriceCalc = 6
    ' The map's name for the normal start, in which it loads the departure and destination.
    Regular = Normal
    ETOfromPPS_CIPOffset_And_CIP = 8
    PlanningModeUseAirwayId = 9
End Enum

''' <summary>
''' Fields in StoredRouteList importfile
''' </summary>
Public Enum StoredRouteImportFields
    'Field0=AdDep, Field1=AdDes, Field2=Route, Field3=FL, 
    Adep = 0
    ''' <summary>
    ''' Values are zero-based field positions in an import row. Renumbering one changes which
    ''' field is read.
    ''' </summary>
    Dest = 1
    Route = 2
    Flightlevel = 3
    'Field4=RouteName, Field5=RouteType, Field6=RouteVariant, Field7=ValidFrom, Field8=ValidTo, 
    RouteName = 4
    RouteType = 5
    RouteVariant = 6
    ValidFrom = 7
    ValidTo = 8
    'Field9=Alt1, Field10=Alt1FL, Field11=Alt2, Field12=Alt2FL
    Alt1 = 9
    Alt1FL = 10
    Alt2 = 11
    Alt2FL = 12
    'Field13 = Remark field, 
    Remarks = 13
    'Field14=MinFL, Field15=MaxFL, Field16=DOW, Field17=DOLF, Field18=Dist
    MinFL = 14
    MaxFL = 15
    DOW = 16
    DOLF = 17
    Dist = 18
End Enum
