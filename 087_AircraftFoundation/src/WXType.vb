''' <summary>Weather report or forecast type</summary>
Public Enum WXType
    ''' <summary>
    ''' Metar is 0, Taf 1, LTaf 2, and ALL 3 comes last.
    ''' </summary>
    Metar
    Taf
    LTaf
    ALL
End Enum
