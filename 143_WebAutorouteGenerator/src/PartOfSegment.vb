''' <summary>
''' Defines which part of a segment a point is within.
''' </summary>
Public Enum PartOfSegment

    ''' <summary>
    ''' Point is within the Altitude filter for both the start and the end of the segment
    ''' </summary>
    Both

    ''' <summary>
    ''' Point is within the Altitude filter only at the start of the segment.
    ''' </summary>
    Start

    ''' <summary>
    ''' Point is within the Altitude filter only at the end of the segment.
    ''' </summary>
    [End]
End Enum
