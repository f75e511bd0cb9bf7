''' <summary>
''' Aircraft configuration categories, explicitly numbered 0 (General) to 9 (EropsEtops).
''' </summary>
Public Enum AcftConfType
    General = 0
    ATC = 1
    Basic = 2
    User = 3
    Climb = 4
    Cruise = 5
    DescentHolding = 6
    Takeoff = 7
    Landing = 8
    EropsEtops = 9

End Enum
