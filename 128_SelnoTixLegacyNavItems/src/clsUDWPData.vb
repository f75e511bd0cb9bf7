''' <summary>
''' A user-defined waypoint as the user keeps it: id, ICAO region and FIR, frequency, position,
''' magnetic variation, type, airway and name.
''' </summary>
Public Class clsUDWPData
    Public Property ID As String
    Public Property ICAO As String
    Public Property FIR As String
    Public Property Freq As Single
    Public Property Position As clsPosition
    Public Property Var As Short
    Public Property Type As String
    Public Property Awy As String
    Public Property Name As String

    Public Sub New()
    End Sub

    Public Sub New(ByVal ID As String, ByVal ICAO As String, ByVal Freq As Single, ByVal Latitude As Single, ByVal Longitude As Single,
                   ByVal Var As Short, ByVal Type As String, ByVal Awy As String, ByVal Name As String)
        Me.ID = ID
        Me.ICAO = ICAO
        Me.Freq = Freq
        Me.Position = New clsPosition(Latitude, Longitude)
        Me.Var = Var
        Me.Type = Type
        Me.Awy = Awy
        Me.Name = Name
    End Sub
End Class
