' Holds one airport's identifier, coordinates, magnetic variation, runway length, names and flags,
' and builds a clsPosition from latitude and longitude at construction. Elevation is kept only on
' that position, not as a separate property. UI_Position and UI_Var give display strings, and
' Clone makes a shallow copy.
Imports System
Imports SelnoTix

Public Class clsAptData

    Public Property Position As Legacy.Navigation.clsPosition
    Public Property ID() As String
    Public Property Lat() As Single
    Public Property Lon() As Single
    Public Property Var() As Short
    Public Property RwyL() As Short
    Public Property Name() As String
    Public Property Dame() As String
    Public Property Iata() As String
    Public Property Fir() As String = ""
    Public Property IFR() As Boolean
    Public Property AirportOfEntry() As Boolean

    Public ReadOnly Property UI_Position As String
        Get
            ' Relies on Position, which the constructor sets.
            Return Position.ToString(Legacy.Navigation.clsPosition.PositionFormats.UserInteface)
        End Get
    End Property

    Public ReadOnly Property UI_Var As String
        Get

            ' Negative variation is shown as west with its magnitude, and zero or positive as
            ' east. For example, -5 gives "W 5" and 3 gives "E 3".
            Dim  VarStr As String
            If Var < 0 Then
                VarStr = "W " & Math.Abs(Var).ToString
            Else
                VarStr = "E " & Var.ToString
            End If

            Return VarStr

        End Get
    End Property

    Public Sub New(ByVal Id As String, ByVal Lat As Single, ByVal Lon As Single, ByVal Var As Short, _
        ByVal Name As String, ByVal Elev As Short, ByVal RwyL As Short, ByVal Iata As String, _
        ByVal FIR As String, ByVal IFR As Boolean, ByVal AirportOfEntry As Boolean)
        Initialize(Id, Lat, Lon, Var, Name, Elev, RwyL, Iata, FIR, IFR, AirportOfEntry)
    End Sub

    Private Sub Initialize(ByVal Id As String, ByVal Lat As Single, ByVal Lon As Single, ByVal Var As Short, _
        ByVal Name As String, ByVal Elev As Short, ByVal RwyL As Short, ByVal Iata As String, _
            ByVal FIR As String, ByVal IFR As Boolean, ByVal AirportOfEntry As Boolean)
        Try
            Me.ID = Id
            Me.Lat = Lat
            Me.Lon = Lon
            ' Built from the Lat and Lon just stored, so those assignments must come first.
            Me.Position = New Legacy.Navigation.clsPosition(Me.Lat, Me.Lon)
            Me.Position.Elevation = Elev
            Me.Var = Var
            Me.Name = Name
            Me.RwyL = RwyL
            Me.Iata = Iata
            Me.Fir = FIR
            Me.IFR = IFR
            Me.AirportOfEntry = AirportOfEntry
        Catch ex As Exception
            Throw New Exception("PPSData - clsAPTData", ex)
        End Try
    End Sub

    Public Function Clone() As clsAptData
        ' MemberwiseClone copies fields only, so the clone shares the same clsPosition object with
        ' the original.
        Return DirectCast(Me.MemberwiseClone(), clsAptData)
    End Function

End Class
