''' <summary>
''' Values start at 1, so an unset Location (0) matches no part.
''' </summary>
Public Enum MBDocumentPart
    HEADER = 1
    BODY = 2
    FUEL_DATA = 3
    MASS_DATA = 4
    COMMENTS = 5
    FOOTER_LEFT = 6
    FOOTER_RIGHT = 7
    ' FlightPlanning's load sheet: the basic items' table, the commander's signature and the dispatcher
    DocumentHeader = BODY
    DocumentFooter = FOOTER_LEFT
    DocumentFooterTxt = FOOTER_RIGHT
End Enum
