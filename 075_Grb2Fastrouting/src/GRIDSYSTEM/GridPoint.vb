' Holds a grid point's ID, number and coordinates, and tests whether a longitude lies within half
' a longitude step of it. GetClosestPoint falls back to the next lower point number when it does
' not. GRID_Area repeats DMIFILES.GRID_Area member for member, so code importing both namespaces
' must qualify it.
Imports Grb2Fastrouting.DMIFILES

Namespace GRIDSYSTEM
Public Class GridPoint
    Public Property PointID() As String
    Public Property PointNumber() As Integer
    Public Property PointLat() As Double
    Public Property PointLon() As Double

    Public Sub New(ByVal lat As Double, ByVal lon As Double)
        _pointLat = lat
        _pointLon = lon
    End Sub

    ''' <summary>
    ''' Example: point at lon 10, lonDif 1.5, current 10.5 gives 0.5 &lt; 0.75, so this point's
    ''' number; current 11 gives 1 ≥ 0.75, so the number minus one.
    ''' </summary>
    Public Function GetClosestPoint(ByVal currentLon As Double, ByVal lonDif As Double) As Integer
        Dim closestPoint As Integer = 0
        If Math.Abs(_pointLon - currentLon) < (lonDif / 2) Then
            closestPoint = _pointNumber 'youngest neighboor
        Else
            closestPoint = _pointNumber - 1
        End If

        Return closestPoint
    End Function

    Public Function IsClosestPoint(ByVal currentLon As Double, ByVal lonDif As Double) As Boolean
        If Math.Abs(_pointLon - currentLon) < (lonDif / 2) Then
            Return True
        Else
            Return False
        End If
    End Function
End Class

Public Enum Hemisphere
    North
    South
End Enum

Public Enum GRID_Area
    Area_37
    Area_38
    Area_39
    Area_40
    Area_41
    Area_42
    Area_43
    Area_44
End Enum
End Namespace
