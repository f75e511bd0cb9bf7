''' <summary>
''' Flight plan columns numbered from zero in declared order; reordering members changes every later
''' value.
''' </summary>
Public Enum FPLColumns
    ID
    FlightLogID
    PPSName
    SchTimeDep
    Adep
    Dest
    Alt1
    Alt2
    ATCRoute
    Fl
    AcftId
    Draft
    AMEXSYId
    CrewBriefingId
    AcftConfId
    AcftCruiseProfileId
    Ident
End Enum
