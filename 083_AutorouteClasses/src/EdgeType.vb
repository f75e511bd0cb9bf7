''' <summary>
''' Edge kind; Default is zero, so an unset field reads Default.
''' </summary>
Public Enum EdgeType
    [Default] = 0
    Parallel = 1
End Enum
