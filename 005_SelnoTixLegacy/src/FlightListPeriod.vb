''' <summary>
''' Flight list time windows, implicitly numbered Prev2Next6Hrs = 0 to AnyPeriod = 5.
''' </summary>
Public Enum FlightListPeriod

    Prev2Next6Hrs
    Today
    Tomorrow
    Next24Hrs
    Recent
    AnyPeriod
End Enum
