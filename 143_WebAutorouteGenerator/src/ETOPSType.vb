''' <summary>
''' Defines acceptable values for the ETOPS attribute of a point.
''' </summary>
Public Enum ETOPSType
    ''' <summary>
    ''' Values are 0 to 2 in declaration order, so reordering members changes them.
    ''' </summary>
    Min0
    Min1
    Min2
End Enum
