' Holds one runway record: airport and runway ids, coordinates, ICAO code, length and bearing. The
' constructor hands every value to Initialize, which also builds Position from the coordinates and
' rethrows any failure wrapped with the original exception.
Imports SelnoTix


Public Class clsRwyData

    Public Property Position As Legacy.Navigation.clsPosition
    Public Property AptId As String
    Public Property ID As String
    Public Property Lat As Single
    Public Property Lon As Single
    Public Property Icao As String
    '1,   6=> 006
    '14, 26=> 260
    Public Property Length As Integer
    Public Property Bearing As Integer


    Public Sub New(AptId As String, Id As String, Lat As Single, Lon As Single, Icao As String, Length As Integer, Bearing As Int16)
        Initialize(AptId, Id, Lat, Lon, Icao, Length, Bearing)

    End Sub

    Private Sub Initialize(AptId As String, Id As String, Lat As Single, Lon As Single, Icao As String, Length As Integer, Bearing As Int16)
        Try
            Me.AptId = AptId
            Me.ID = Id
            Me.Lat = Lat
            Me.Lon = Lon
            ' Runs after Lat and Lon are set, so Position uses the stored coordinates.
            Me.Position = New Legacy.Navigation.clsPosition(Me.Lat, Me.Lon)
            Me.Icao = Icao
            Me.Length = Length
            Me.Bearing = Bearing
        Catch ex As Exception
            Throw New Exception("PPSData - clsRWYData", ex)
        End Try
    End Sub

End Class
