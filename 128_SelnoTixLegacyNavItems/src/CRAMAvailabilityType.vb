' Declares an enumeration with two availability kinds, valued zero and one.
Imports SelnoTix.Legacy.Navigation

Public Enum CRAMAvailabilityType
    LACDR = 0
    LCATSRTE = 1
End Enum
