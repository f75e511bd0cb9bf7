''' <summary>
''' Lists two ATC unit identifiers, with implicit values zero and one.
''' </summary>
Public Enum ATCUnits
    EBBDZMFP
    LFPYZMFP
End Enum
