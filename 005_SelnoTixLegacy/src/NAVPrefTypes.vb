''' <summary>
''' Navigation preference kinds, implicitly numbered Empty = 0 through CHART = 3.
''' </summary>
Public Enum NAVPrefTypes
    Empty
    NAV
    FIR
    CHART

End Enum
