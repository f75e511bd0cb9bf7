''' <summary>
''' Distance and CALVELIA start at 1, so an unassigned field holds 0, matching neither.
''' </summary>
Public Enum AutorouteCalcMethod
    Distance = 1
    CALVELIA = 2
End Enum
