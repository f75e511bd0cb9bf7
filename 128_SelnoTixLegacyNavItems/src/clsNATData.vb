Imports System.Globalization
Imports SelnoTix.Legacy.Navigation

''' <summary>
''' North Atlantic track of a track message: a track line "A CYMON 59/20 60/30 ..." gives the
''' track letter as ID and each later word as a track point. A point written "56/20" or "5620N" is
''' 56N 020W; a named point keeps only its id until the nav data place it. Levels and other remark
''' words after the points are not part of the line that clsNATFile hands in.
''' </summary>
Public Class clsNATData
    Public Property ID As String
    Public Property NATPoints As New List(Of clsNATPoint)
    Public Property NATNAR As clsNATNARData

    Public Sub New()
    End Sub

    Public Sub New(ByVal s As String)
        Dim words() As String = s.Trim().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        If words.Length = 0 Then Exit Sub
        ID = words(0)
        For i As Integer = 1 To words.Length - 1
            NATPoints.Add(New clsNATPoint(words(i), GetPosition(words(i))))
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

    Public Class clsNATPoint
        Public Property ID As String
        Public Property Position As clsPosition
        Public Property FIR As String

        Public Sub New(ByVal Id As String)
            Me.ID = Id
        End Sub

        Public Sub New(ByVal Id As String, ByVal Position As clsPosition)
            Me.ID = Id
            Me.Position = Position
        End Sub
    End Class
End Class

''' <summary>
''' North American route line of a track message ("NAR N123A N125B" or "NAR- ..."): one NAT entry
''' per route name, named "NAT NAR " and the route, whose points come from the airway of that name.
''' </summary>
Public Class clsNATNARData
    Public Property NATList As New List(Of clsNATData)

    Public Sub New(ByVal s As String)
        Dim words() As String = s.Substring(4).Split(New Char() {" "c, "-"c}, StringSplitOptions.RemoveEmptyEntries)
        For Each word As String In words
            NATList.Add(New clsNATData() With {.ID = "NAT NAR " & word})
        Next
    End Sub
End Class
