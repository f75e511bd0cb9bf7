''' <summary>
''' Declares three enumerations: sources with NotSet as zero, SRD type codes with EMPTY as zero, and
''' UDWPColumns with explicit values from 1 to 10.
''' </summary>
Public Enum SRSSource
    NotSet
    DFS
    RusRoutes
    UKNATS
    RAD
    FAA
    DB
End Enum

Public Enum SRDTypes
    EMPTY
    APTAPT
    NAVAPT
    APTNAV
    NAVNAV
    EXITNATE
    EXITNATU
    ENTRNATE
    ENTRNATU
End Enum

Public Enum UDWPColumns
    ID = 1
    FIR = 2
    Freq = 3
    Lat = 4
    Lon = 5
    Var = 6
    Type = 7
    Name = 8
    NotInUse = 9
    Remark = 10
End Enum
