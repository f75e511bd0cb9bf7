Namespace GRIDSYSTEM
''' <summary>
''' PointNumber is not set by the constructor. The caller assigns it.
''' </summary>
Public Class GridPoint
#Region "public properties and variables"

    Public Property PointNumber As Integer
    Public Property PointLat As Double
    Public Property PointLon As Double
    ''' <summary>
    ''' Creates a point and the lat and lon is inserted toing the parameters used to create a gridpoint
    ''' </summary>
    ''' <param name="lat"></param>
    ''' <param name="lon"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal lat As Double, ByVal lon As Double)
        _pointLat = lat
        _pointLon = lon

    End Sub

    ''' <summary>
    ''' Returns the number of the closest point- fx desired longitude is 21, the gridpoints are 19,20,21 then 21 or 20 is returned. That is
    ''' 20 if the desired longitude (21) is below the midpoint between gridpoints (20 and 21) and 21 if the desired longitude 21 is
    ''' above the midpoint between gridpoints (20 and 21)
    ''' </summary>
    ''' <param name="currentLon"></param>
    ''' <param name="lonDif"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetClosestPoint(ByVal currentLon As Double, ByVal lonDif As Double) As Integer
        Dim pointNr As Integer = 0
        'if latDiff < itude different between points then no interpolation is made. That is the targetwdt is closest to a true grid point (in the x direction)
        If Math.Abs(_pointLon - currentLon) < lonDif / 2 Then
            pointNr = Me._pointNumber
        Else 'value between grid points - interpolate later
            pointNr = Me._pointNumber - 1
        End If
        Return pointNr
    End Function

#End Region

End Class
End Namespace
