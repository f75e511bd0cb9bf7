' Holds a flight's departure and destination airports, each built from an ICAO code, and a
' departure time kept as an unparsed string.
Namespace SELNOTIX
Public Class FlightPlan
    Public DepartureAirport As Airport
    Public DestinationAirport As Airport
    Private CDepartureTime As String


    Public Property DepartureTime() As String
        Get
            ' Assigning to the property's own name sets the getter's return value.
            DepartureTime = CDepartureTime
        End Get
        Set(ByVal Value As String)
            CDepartureTime = Value
        End Set
    End Property


    Public Sub New(ByVal DepartureAirportICAO As String, ByVal DestinationAirportICAO As String, ByVal DepartureTime As String)
        DepartureAirport = New Airport(DepartureAirportICAO)
        DestinationAirport = New Airport(DestinationAirportICAO)
        Me.DepartureTime = DepartureTime
    End Sub

End Class
End Namespace
