''' <summary>
''' Crew roles, with Other for any role not listed; Captain is zero, so an unset field defaults to
''' it.
''' </summary>
Public Enum AcftCrewRole
    Captain
    Copilot
    CabinAttendant
    Other
End Enum
