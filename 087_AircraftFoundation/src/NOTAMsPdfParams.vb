''' <summary>
''' Parameters for a NOTAM PDF, valued zero through nine in declared order.
''' </summary>
Public Enum NOTAMsPdfParams
    PPSName
    DepApt
    STD
    DestApt
    AltAptICAOs
    FIRICAOs
    MinFL
    MaxFL
    AdeqAptICAOs
    Ident
End Enum
