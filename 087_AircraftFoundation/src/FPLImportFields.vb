''' <summary>
''' Fields read when importing a flight plan, valued zero through fourteen in declared order.
''' </summary>
Public Enum FPLImportFields
    Ident
    DOF
    Adep
    STD
    Dest
    STA
    AcftType
    TailNumber
    Crew
    Pax
    Cargo
    PIC
    CoPilot
    CabinAttendant
    OtherCrew
End Enum
