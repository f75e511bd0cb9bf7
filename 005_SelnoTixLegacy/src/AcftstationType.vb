''' <summary>
''' Station kinds with implicit values, Empty = 0 through Fuel = 4.
''' </summary>
Public Enum AcftstationType
    Empty
    Crew
    Passenger
    Luggage
    Fuel


End Enum
