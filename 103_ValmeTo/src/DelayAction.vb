''' <summary>
''' Lists the two ways a delay is applied: NewEOBT or TimeRange.
''' </summary>
Public Enum DelayAction
        NewEOBT
        TimeRange
    End Enum
