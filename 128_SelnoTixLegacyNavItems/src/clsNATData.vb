Imports System.Globalization

''' <summary>
''' One organised North Atlantic track as its message line gives it: the track letter, then its
''' points in order, e.g. "A PIKIL 56/20 57/30 58/40 59/50 PRAWN". A point written "56/20" is 56N
''' 020W; "5620N" likewise; a named point keeps only its id until the nav data place it.
''' </summary>
Public Class clsNATData

    ''' <summary>One point of the track: its id, FIR and position (Nothing for a named point).</summary>
    Public Class clsNATPoint
        Public Property ID As String
        Public Property FIR As String
        Public Property Position As clsPosition

        Public Sub New(ByVal ID As String, ByVal Position As clsPosition)
            Me.ID = ID
            Me.Position = Position
        End Sub
    End Class

    Public Property ID As String
    Public Property NATPoints As New List(Of clsNATPoint)
    ''' <summary>The North American routes that the message lists for this track.</summary>
    Public Property NATNAR As clsNATNARData

    Public Sub New(ByVal Row As String)
        Dim Parts As String() = Row.Trim().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        ID = Parts(0)
        For i As Integer = 1 To Parts.Length - 1
            NATPoints.Add(New clsNATPoint(Parts(i), GetPosition(Parts(i))))
        Next
    End Sub

    ''' <summary>"56/20" or "5620N": whole degrees north and west; anything else is no position.</summary>
    Public Shared Function GetPosition(ByVal Point As String) As clsPosition
        Dim Lat As Integer, Lon As Integer
        If Point.Contains("/") Then
            Dim LatLon As String() = Point.Split("/"c)
            If LatLon.Length = 2 AndAlso Integer.TryParse(LatLon(0), Lat) AndAlso Integer.TryParse(LatLon(1), Lon) Then
                Return New clsPosition(Lat, -Lon)
            End If
        ElseIf Point.Length = 5 AndAlso Point.EndsWith("N") AndAlso Integer.TryParse(Point.Substring(0, 2), NumberStyles.None, CultureInfo.InvariantCulture, Lat) AndAlso
               Integer.TryParse(Point.Substring(2, 2), NumberStyles.None, CultureInfo.InvariantCulture, Lon) Then
            Return New clsPosition(Lat, -Lon)
        End If
        Return Nothing
    End Function
End Class

''' <summary>
''' A NAR line of a NAT message: "NAR" followed by the North American routes that join the tracks,
''' each written "NAME-" or as a route of points ("NAR KENKI-BERUS N123B-"). Each route becomes a
''' track of its own in NATList.
''' </summary>
Public Class clsNATNARData
    Public Property NATList As New List(Of clsNATData)

    Public Sub New(ByVal Row As String)
        Dim Text As String = Row.Trim().Substring(3).Trim(" "c, "-"c)
        If Text = "" OrElse Text.ToUpperInvariant() = "NIL" Then Return
        For Each Route As String In Text.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim NAR As New clsNATData(Route.Replace("-", " "))
            NATList.Add(NAR)
        Next
    End Sub
End Class
