''' <summary>
''' Node kind; Default is zero, so an unset field reads Default.
''' </summary>
Public Enum NodeType
    [Default] = 0
    Source = 1
    Sink = 2
    Force = 3
End Enum
