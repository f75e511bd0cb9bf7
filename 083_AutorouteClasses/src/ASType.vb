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
End Enum
