''' <summary>
''' Names the FPLMessageType kinds, FPL through RRP, and the FPLListPeriod choices.
''' </summary>
Public Enum FPLMessageType
    FPL
    DLA
    CNL
    CHG
    ACK
    REJ
    SAM
    SRM
    RRP

End Enum
Public Enum FPLListPeriod
        Prev2Next6Hrs
        Today
        Tomorrow
        Next24Hrs
        Recent
        All
    End Enum
