''' <summary>Which procedure a resolved route point belongs to.</summary>
Public Enum ProcedureConnectionType
    None
    SID
    STAR
    Approach
    MissedApproach
End Enum
