''' <summary>
''' Airport roles in a flight plan: departure, destination, two alternates and en route.
''' </summary>
Public Enum FPLAptType
    Adep
    Dest
    Alt1
    Alt2
    Enroute
End Enum
