''' <summary>
''' Kind of load an aircraft station holds; Empty is zero, so it is the default.
''' </summary>
Public Enum AcftstationType
    Empty
    Crew
    Passenger
    Luggage
    Fuel
End Enum
