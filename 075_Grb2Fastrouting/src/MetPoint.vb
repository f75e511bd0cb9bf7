''' <summary>
''' A position, flight level and time with weather fields; the constructor sets all but the weather
''' fields, which stay zero, and gives each instance a new Guid.
''' </summary>
Public Class MetPoint
    Public LAT As Double
    Public LON As Double
    Public TIME As DateTime
    Public FL As Integer
    Public WindSpeed As Integer
    Public WindDirection As Integer
    Public Temperature As Integer
    Public ID As Guid

    Public Sub New(ByVal latitude As Double, ByVal longitude As Double, ByVal flightLevel As Integer, ByVal currentTime As DateTime)
        LAT = latitude
        LON = longitude
        TIME = currentTime
        FL = flightLevel
        ID = Guid.NewGuid
    End Sub

End Class
