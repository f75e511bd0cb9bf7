Namespace GRIDSYSTEM
Public Class GridSystem

    ''' <summary>
    ''' Read from the enums once, when the type is first used: 8 areas and 12 levels.
    ''' </summary>
    Public Shared numberOfAreas As Integer = [Enum].GetValues(GetType(GRID_AreaNumber)).Length 'The number of areas - in this case 8
    'Find number of levels = the total number of objects/icons to create
    Public Shared numberOflevels As Integer = [Enum].GetValues(GetType(Level_Name)).Length 'The number of levels - in this case 12
    ''' <summary>
    ''' Characters 5-6 of "Area_37" give 37, so the member names must keep this form.
    ''' </summary>
    Public Shared firstArea As Integer = [Enum].GetValues(GetType(GRID_AreaNumber)).GetValue(0).ToString.Substring(5, 2)
#Region "Public functions"
    ''' <summary>
    ''' Find the area closest to the current position 
    ''' </summary>
    ''' <param name="currentLat"></param>
    ''' <param name="currentLon"></param>
    ''' <returns></returns>
    ''' <remarks>Areas lon goes from -30 to 360 not -180 to 180 - Lat -90 to 90 [-90 = South pole, 90 = North pole]
    ''' and the countries [Areas] in the far west in Europe have a lon from -30 to 60 and the east european countries 
    '''  have lon from 60 to 150 etc . </remarks>
    Public Function FindRelevantArea(ByVal currentLat As Double, ByVal currentLon As Double) As GridArea
        ' If no area matches, an unset GridArea comes back with all borders 0.
        Dim relevantArea As New GridArea
        ' Maps the longitude into [-30, 330), the span the areas cover, e.g. -45 becomes 315 and
        ' 350 becomes -10.
        If currentLon < -30 Then
            currentLon = 360 + currentLon
        End If
        If currentLon >= 330 And currentLon <= 360 Then
            currentLon = currentLon - 360
        End If
        ' The last pass, j = numberOfAreas, has no case in SetAreaBorders. Its borders stay 0, so
        ' it can never match.
        For j As Integer = 0 To numberOfAreas
            Dim area1 As New GridArea(CType(j, GRID_AreaNumber))
            ' Longitude is start-inclusive and end-exclusive. Latitude includes both ends, so
            ' latitude 0 matches a north and a south area, and the later south area is kept.
            If currentLon >= area1.StartLon AndAlso currentLon < area1.EndLon AndAlso currentLat >= area1.StartLat AndAlso currentLat <= area1.EndLat Then
                relevantArea = area1
            End If

        Next
        Return relevantArea
    End Function
    ''' <summary>
    ''' The number of points in the rows - the number of points in one row is area.NumberOfPoints [row 1 has 1 point, row 2 until 73 [equatorial] the number is below
    ''' or equal to the last then row 3 is less than equatorial 73 etc.]. The Length is 88 not 90 because the points in the extreme north and south is only
    ''' de facto points above 88 and below -88 the extreme points is repetead
    ''' </summary>
    ''' <param name="currentRowNr"></param>
    ''' <param name="currentHemisphere"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNumberOfPointsInRowsBefore(ByVal currentRowNr As Integer, ByVal currentHemisphere As Hemisphere) As Integer
        ' Adds up the points in rows 1 to currentRowNr - 1, so row 1 gives 0.
        Dim totalPointsBefore As Integer = 0
        For i As Integer = 1 To currentRowNr - 1 '-1 because we dont want to add the points in the same row as the desired point is placed.
            Dim aRow As New GridRow(i, currentHemisphere)
            totalPointsBefore += aRow.NumberOfPoints
        Next
        Return totalPointsBefore
    End Function
    ''' <summary>
    ''' Find the desired grid point - that is the point closest to the currentLat and currentLon
    ''' </summary>
    ''' <param name="currentLat"></param>
    ''' <param name="currentLon"></param>
    ''' <returns>The point number of the grid point which is closest to the current position [currentLat and currentLon]</returns>
    ''' <remarks>Return choice</remarks>
    Public Function FindClosestGridPoint(ByVal currentLat As Double, ByVal currentLon As Double, ByVal area As GridArea) As Integer
        'First find the row number
        Dim closestPoint As Integer = 0
        ' Counts the points in earlier rows plus the points passed in the chosen row, which gives
        ' a running point number.
        Dim totalPointsBefore As Integer = 0
        If currentLon < -30 Then
            currentLon = 360 + currentLon
        End If
        If currentLon >= 330 And currentLon <= 360 Then
            currentLon = currentLon - 360
        End If


        For i As Integer = 1 To 73
            Dim aRow As New GridRow(i, area.Hemisphere)
            ' Same latitude SetLat gives, since StartLat is 0 in the north and -90 in the south.
            aRow.RowLat = area.StartLat + 1.25 * (i - 1)
            'Find the the nearest row
            If currentLat < aRow.RowLat Then
                Dim closestRowNr As Integer = aRow.GetClosestRowNr(currentLat) '
                Dim closestRow As New GridRow(closestRowNr, area.Hemisphere)
                totalPointsBefore = GetNumberOfPointsInRowsBefore(closestRowNr, area.Hemisphere)
                'Find the closest gridpoint in the row by iterating through all gridpoints in the row
                'until the point is found
                For J As Integer = 1 To closestRow.NumberOfPoints - 1 '-1 because the last point is the same as the first point in the next Row [column (Naxmax)=1 
                    ' Boundary longitude of point J, e.g. in Area_37 at the equator, longitude 10
                    ' is first passed at J = 33 (-30 + 33 * 1.25 = 11.25).
                    Dim lonDif As Double = area.StartLon + (closestRow.DifBetweenPoints * J)
                    If currentLon < lonDif Then
                        Dim lastPoint As GridPoint = New GridPoint(closestRow.RowLat, lonDif)
                        lastPoint.PointNumber = totalPointsBefore + 1
                        Dim npm As Integer = closestRow.NumberOfPoints
                        closestPoint = lastPoint.GetClosestPoint(currentLon, closestRow.DifBetweenPoints)
                        Return closestPoint
                    Else
                        totalPointsBefore += 1
                    End If

                Next

            End If
        Next
        ' 0 is returned when the latitude is above every row or the longitude lies past the last
        ' point of the row.
        Return closestPoint
    End Function

#End Region

End Class
End Namespace
