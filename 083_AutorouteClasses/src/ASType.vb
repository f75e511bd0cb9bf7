''' <summary>
''' No explicit values, so members number from 0 in order and reordering changes them.
''' </summary>
Public Enum ASType
    Airway
    SRS
    Random
    DCT
    NAT
    AUSOTS
    PACOTS
    ' A leg to a single point with no airway of its own; its value is the one of SelnoTix.Legacy.AutorouteClasses.
    PointType = 11
End Enum
