''' <summary>
''' Crew roles with explicit values, Captain = 0 through Other = 3.
''' </summary>
Public Enum AcftCrewRole
    Captain = 0
    Copilot = 1
    CabinAttendant = 2
    Other = 3
End Enum
