' Gives each navigation item kind the character code of its one-letter tag as its value, such as
' 86 for V.
Imports SelnoTix.Legacy.Navigation

Public Enum NAVItemType
    AirwayFix = Asc("A"c)
    VOR = Asc("V"c)
    MNPS = Asc("O"c)
    NDB = Asc("N"c)
    DME = Asc("D"c)
    ILS = Asc("I"c)
    RVSM = Asc("R"c)
    TACAN = Asc("T"c)
End Enum
