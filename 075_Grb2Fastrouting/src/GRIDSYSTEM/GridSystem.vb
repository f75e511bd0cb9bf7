' Maps a latitude and longitude onto a grid of eight 90-by-90-degree areas, four north of the
' equator and four south, whose rows lie 1.25 degrees apart and hold fewer points toward the
' poles, and finds the nearest grid point with its four neighbours. GridSystem folds the longitude
' into the -30..330 span and picks the GridArea whose half-open borders contain it. It then scans
' GridRow latitudes for the nearest row and steps along that row's points for the nearest point.
' Point numbers count from 1 across all rows of an area, starting at the row on StartLat, so a
' number is the sum of points in earlier rows plus the position in the row. GetNeighbours derives
' the west, east, north and south points, moving into the neighbouring GridArea named by the
' area's fields when a step leaves the area.
Imports Microsoft.VisualBasic
Imports System.Math
Namespace GRIDSYSTEM
''' <summary>
''' Holds no per-instance state; each method builds the GridArea and GridRow objects it needs, so
''' the public methods can be called in any order.
''' </summary>
Public Class GridSystem

    ''' <summary>
    ''' Counts the GRID_Area members; FindRelevantArea uses this as the upper bound of its loop.
    ''' </summary>
    Public Shared numberOfAreas As Integer = System.Enum.GetValues(GetType(GRID_Area)).Length
    ''' <summary>
    ''' Takes characters 5 and 6 of the first member name that GetValues returns, so a name such as
    ''' Area_37 yields 37.
    ''' </summary>
    Public Shared firstArea As Integer = CInt(System.Enum.GetValues(GetType(GRID_Area)).GetValue(0).ToString.Substring(5, 2))

    ''' <summary>
    ''' Returns the area whose longitude span [StartLon, EndLon) and latitude span [StartLat,
    ''' EndLat) contain the folded position.
    ''' </summary>
    Public Function FindRelevantArea(ByVal currentLat As Double, ByVal currentLon As Double) As GridArea

        'The DMI-coverage has global greenwich meridian coverage. There are no relevant data in areas 1-36.
        'All relevant areas is positioned in area 37-44

        Dim relevantArea As New GridArea
        ' Values below -30 get +360 and values in [330, 360] get -360, bringing longitude into the
        ' spans of the area borders. For example, -45 becomes 315 and 345 becomes -15.
        If currentLon < -30 Then
            currentLon = currentLon + 360
        End If
        ' Any input from -180 to 360 ends in the -30..330 range; values above 360 are left
        ' unchanged and match no area.
        If currentLon <= 360 AndAlso currentLon >= 330 Then
            currentLon = currentLon - 360
        End If
        ' Each integer from 0 to numberOfAreas is cast to GRID_Area and its borders are built.
        ' Because the spans are half-open, the shown areas do not overlap, and a later match would
        ' overwrite an earlier one. Latitude 90 fails every EndLat test, so the pole itself
        ' matches nothing.
        For no As Integer = 0 To numberOfAreas
            Dim area As New GridArea(CType(no, GRID_Area))
            If currentLon >= area.StartLon AndAlso currentLon < area.EndLon Then
                If currentLat >= area.StartLat AndAlso currentLat < area.EndLat Then
                    relevantArea = area

                End If
            End If
        Next no
        ' When nothing matched, this is the blank GridArea from the parameterless constructor,
        ' with all borders at zero.
        Return relevantArea

    End Function

    ''' <summary>
    ''' Sums NumberOfPoints of rows 1 to currentRowNr - 1 of the hemisphere, giving the offset of
    ''' the row's first point; row 1 gives 0, and northern row 3 gives 73 + 73 = 146. Every call
    ''' rebuilds each earlier row, so the cost grows with the row number.
    ''' </summary>
    Public Function GetNumberOfPointsInRowsBefore(ByVal currentRowNr As Integer, ByVal currentHemisphere As Hemisphere) As Integer

        Dim numberOfGridPoints As Integer = 0
        For rowNr As Integer = 1 To currentRowNr - 1
            Dim row As New GridRow(rowNr, currentHemisphere)
            numberOfGridPoints = numberOfGridPoints + row.NumberOfPoints
        Next rowNr
        Return numberOfGridPoints
    End Function

    ''' <summary>
    ''' Finds the grid point nearest the position inside the given area and returns it with its
    ''' neighbours under the keys current, west, east, north and south. The dictionary is empty when
    ''' no row lies above currentLat or when the longitude reaches past the area's last point, since
    ''' the scans then run out without returning.
    ''' </summary>
    Public Function GetClosestPointWithNeighbours(ByVal currentLat As Double, ByVal currentLon As Double, ByVal area As GridArea) As Dictionary(Of String, GridPoint)

        Dim neighbours As New Dictionary(Of String, GridPoint)
        Dim row As GridRow
        Dim gridPointNumber As Integer = 0
        Dim accumPointNumbers As Integer = 0
        Dim absPointNumber As Integer
        ' Same longitude folding as FindRelevantArea, so a position can be given in either the
        ' -180..180 or the 0..360 form.
        If currentLon < -30 Then
            currentLon = currentLon + 360
        End If
        If currentLon <= 360 AndAlso currentLon >= 330 Then
            currentLon = currentLon - 360
        End If

        ' Scans rows upward from StartLat and acts on the first row lying above currentLat; the
        ' nearest row is then that one or the one below it.
        For rowNr As Integer = 1 To 73
            Dim latRow As New GridRow(rowNr, area.Hemisphere)
            ' Replaces the constructor's latitude with one counted from the area's StartLat; for
            ' the shown areas both are equal. NumberOfPoints keeps the value computed from the
            ' constructor's latitude.
            latRow.RowLat = area.StartLat + GridRow.difBetweenRows * (rowNr - 1)
            If currentLat < latRow.RowLat Then
                'The RowNr for the relevant gridrowposition
                Dim closestRow As Integer = latRow.GetClosestRowNr(currentLat)
                'This gridrow contains the closestpoint
                row = New GridRow(closestRow, area.Hemisphere)

                'The pointNumber for the firs gridpoint in this row
                accumPointNumbers = GetNumberOfPointsInRowsBefore(closestRow, area.Hemisphere)
                ' Point numbers in an area count from 1, so the row's first point on StartLon is
                ' accumPointNumbers + 1.
                gridPointNumber = accumPointNumbers
                ' Step k addresses the row point at StartLon + k * DifBetweenPoints, numbered
                ' accumPointNumbers + k + 1, and the last k lands on EndLon. Example: area 37, row
                ' 1 (73 points, 1.25 apart), currentLon -28: k = 1 gives -28.75, and k = 2 gives
                ' -27.5, the first point east of the position, numbered 3.
                For pointNr As Integer = 1 To row.NumberOfPoints - 1
                    Dim lonpos As Double = area.StartLon + row.DifBetweenPoints * pointNr
                    absPointNumber = gridPointNumber + 1
                    If currentLon < lonpos Then
                        Dim gp As New GridPoint(row.RowLat, lonpos)
                        gp.PointNumber = absPointNumber + 1
                        Dim closestPoint As GridPoint
                        ' IsClosestPoint chooses between this point and the one a spacing further
                        ' west; in the example, that is -27.5 as number 3 or -28.75 as number 2.
                        If gp.IsClosestPoint(currentLon, row.DifBetweenPoints) = True Then
                            'The first point to the east of the vessels position is the closest point
                            closestPoint = gp
                            closestPoint.PointNumber = gp.PointNumber
                        Else
                            'The first point to the east of the vessels position is not the closest point
                            closestPoint = New GridPoint(row.RowLat, lonpos - row.DifBetweenPoints)
                            ' The point one spacing west is one lower in number within the same
                            ' row.
                            closestPoint.PointNumber = gp.PointNumber - 1
                        End If
                        ' AreaNumber.ToString() yields the enum member name, so the ID has the
                        ' form name/number.
                        closestPoint.PointID = area.AreaNumber.ToString() & "/" & closestPoint.PointNumber.ToString
                        ' accumPointNumbers is passed on so that GetNeighbours can number east and
                        ' west points that wrap into the same row of the adjacent area.
                        neighbours = GetNeighbours(area, row, closestPoint, accumPointNumbers)
                        Return neighbours
                    End If
                    gridPointNumber = gridPointNumber + 1
                Next pointNr

            End If
        Next rowNr
        Return neighbours
    End Function

    ''' <summary>
    ''' Builds the neighbours of a pole point: the four points on the ±88.75 row at longitudes 15,
    ''' 105, 195 and 285. These are the middles of the longitude spans of the four areas meeting at
    ''' that pole, and each point has the same number with a different area prefix. Any latitude
    ''' other than exactly 90 or -90 leaves the dictionary unchanged.
    ''' </summary>
    Private Function GetNeighboursForPole(ByVal currentLat As Double, ByVal neighbours As Dictionary(Of String, GridPoint)) As Dictionary(Of String, GridPoint)
        Dim currentPoint, eastPoint, westPoint, southPoint As GridPoint
        Select Case currentLat
            Case 90
                'currentpoint = North
                southPoint = New GridPoint(88.75, 105)
                westPoint = New GridPoint(88.75, 285)
                eastPoint = New GridPoint(88.75, 195)
                currentPoint = New GridPoint(88.75, 15)

                currentPoint.PointID = "37/3444"
                currentPoint.PointNumber = 3444
                eastPoint.PointID = "39/3444"
                eastPoint.PointNumber = 3444
                westPoint.PointID = "40/3444"
                westPoint.PointNumber = 3444
                southPoint.PointID = "38/3444"
                southPoint.PointNumber = 3444

                ' Here currentPoint is stored under west and westPoint under north. The dictionary
                ' passed in must not already hold these four keys, or Add throws an
                ' ArgumentException.
                neighbours.Add("west", currentPoint)
                neighbours.Add("east", eastPoint)
                neighbours.Add("south", southPoint)
                neighbours.Add("north", westPoint)
            Case -90
                'currentpoint = South
                southPoint = New GridPoint(-88.75, 105)
                westPoint = New GridPoint(-88.75, 285)
                eastPoint = New GridPoint(-88.75, 195)
                currentPoint = New GridPoint(-88.75, 15)

                currentPoint.PointID = "41/4"
                currentPoint.PointNumber = 4
                eastPoint.PointID = "43/4"
                eastPoint.PointNumber = 4
                westPoint.PointID = "44/4"
                westPoint.PointNumber = 4
                southPoint.PointID = "42/4"
                southPoint.PointNumber = 4

                neighbours.Add("west", currentPoint)
                neighbours.Add("east", eastPoint)
                neighbours.Add("south", southPoint)
                neighbours.Add("north", westPoint)
        End Select
        Return neighbours
    End Function
    ''' <summary>
    ''' Derives the four neighbours of closestPoint, which must lie on currentRow in currentArea;
    ''' numberOfPointsInRowsBefore is the count of points in the rows before currentRow. Pole points
    ''' go to GetNeighboursForPole. Other points step one spacing along the row and one row spacing
    ''' north and south, and GetClosestGridPointObj snaps the north and south targets to the nearest
    ''' point of the target row.
    ''' </summary>
    Private Function GetNeighbours(ByVal currentArea As GridArea, ByVal currentRow As GridRow, ByVal closestPoint As GridPoint, ByVal numberOfPointsInRowsBefore As Integer) As Dictionary(Of String, GridPoint)
        Dim neighbours As New Dictionary(Of String, GridPoint)
        neighbours.Add("current", closestPoint)
        Dim northNeighbouringArea, southNeighbouringArea As GridArea
        Dim northPoint, eastPoint, westPoint, southPoint As GridPoint

        'Find the pointnumber and pointID for the western and eastern neighbours
        Select Case closestPoint.PointLat
            ' Exact equality works because row latitudes are multiples of 1.25, which a Double
            ' holds exactly; the point sits at ±90 when the nearest row is northern row 73 or
            ' southern row 1.
            Case -90
                neighbours = GetNeighboursForPole(-90, neighbours)
            Case 90
                neighbours = GetNeighboursForPole(90, neighbours)
            Case Else
                westPoint = New GridPoint(currentRow.RowLat, closestPoint.PointLon - currentRow.DifBetweenPoints)
                ' Within a row, neighbours differ by one in number, so point 3 has west neighbour
                ' 2 and east neighbour 4.
                westPoint.PointNumber = closestPoint.PointNumber - 1
                westPoint.PointID = currentArea.AreaNumber.ToString() & "/" & westPoint.PointNumber.ToString()
                ' Stepping west of StartLon wraps to the point before the last of the same row in the
                ' western area, as its last point lies on StartLon: numberOfPointsInRowsBefore +
                ' NumberOfPoints - 1, e.g. 146 + 73 - 1 = 218.
                If westPoint.PointLon < currentArea.StartLon Then
                    westPoint.PointNumber = numberOfPointsInRowsBefore + currentRow.NumberOfPoints - 1
                    westPoint.PointID = currentArea.WestNeighbourArea.ToString() & "/" & westPoint.PointNumber.ToString()
                End If

                neighbours.Add("west", westPoint)


                eastPoint = New GridPoint(currentRow.RowLat, closestPoint.PointLon + currentRow.DifBetweenPoints)

                eastPoint.PointNumber = closestPoint.PointNumber + 1
                eastPoint.PointID = currentArea.AreaNumber.ToString() & "/" & eastPoint.PointNumber.ToString()

                ' The test is strict, so an east point exactly on EndLon stays in this area as the
                ' row's last point. Only a step beyond EndLon moves to the second point of the same
                ' row in the eastern area, as its first point lies on EndLon.
                If (eastPoint.PointLon > currentArea.EndLon) Then
                    'the second pointnumber in the eatern neigbouring area
                    eastPoint.PointNumber = numberOfPointsInRowsBefore + 2
                    eastPoint.PointID = currentArea.EastNeighbourArea.ToString() & "/" & CStr(eastPoint.PointNumber)
                End If

                neighbours.Add("east", eastPoint)

                ' A point on EndLon is also the first point of the eastern area.
                ' GetClosestGridPointObj only returns a point when the longitude lies below the
                ' row's last point at EndLon, so the north and south searches move to the eastern
                ' area at its StartLon. That is the same meridian; for example, 330 in area 40 is
                ' -30 in area 37.
                If closestPoint.PointLon = currentArea.EndLon Then
                    'The closest point is equal to the first point in the eastern neighbouring area
                    currentArea = New GridArea(currentArea.EastNeighbourArea)
                    closestPoint.PointLon = currentArea.StartLon
                End If

                'Find the northern and southern neighbouring area
                northNeighbouringArea = New GridArea(currentArea.NorthNeighbourArea)
                southNeighbouringArea = New GridArea(currentArea.SouthNeighbourArea)
                Select Case currentArea.Hemisphere
                    Case Hemisphere.North

                        ' For northern areas, the row above stays in this area while it is below
                        ' EndLat. A target exactly on EndLat takes the fixed corner point further
                        ' down. A target past EndLat is searched in NorthNeighbourArea, which for
                        ' a northern area is the area across the pole.
                        If currentRow.RowLat + GridRow.difBetweenRows < currentArea.EndLat Then
                            'The northern neighbouring point is in the same area
                            northPoint = Me.GetClosestGridPointObj(currentRow.RowLat + GridRow.difBetweenRows, closestPoint.PointLon, currentArea)
                            neighbours.Add("north", northPoint)

                        ElseIf currentRow.RowLat + GridRow.difBetweenRows > currentArea.EndLat Then
                            'The closestpoint is in the last gidrow in the area, so the northern neighbour point is in the neigbouring area
                            northPoint = Me.GetClosestGridPointObj(currentRow.RowLat + GridRow.difBetweenRows, closestPoint.PointLon, northNeighbouringArea)
                            neighbours.Add("north", northPoint)

                        ElseIf currentRow.RowLat + GridRow.difBetweenRows = currentArea.EndLat Then
                            'The neighbouring row is outside the north area
                            northPoint = New GridPoint(currentArea.EndLat, currentArea.EndLon)
                            northPoint.PointID = currentArea.AreaNumber.ToString() & "/" & CStr(3447)
                            neighbours.Add("north", northPoint)
                        End If

                        ' For row 1 on the equator, the row below lies outside the area and is
                        ' searched at latitude -1.25 in SouthNeighbourArea, the southern area
                        ' directly below.
                        If currentRow.RowLat - GridRow.difBetweenRows < currentArea.StartLat Then
                            'The southern point is in the neighbouring area
                            southPoint = Me.GetClosestGridPointObj(currentRow.RowLat - GridRow.difBetweenRows, closestPoint.PointLon, southNeighbouringArea)
                        Else
                            'The southern neigbouring poiont is in the same area
                            southPoint = Me.GetClosestGridPointObj(currentRow.RowLat - GridRow.difBetweenRows, closestPoint.PointLon, currentArea)
                        End If
                        neighbours.Add("south", southPoint)

                    Case Hemisphere.South
                        ' For southern areas EndLat is the equator, so a target at or above it,
                        ' such as 0 reached from the row at -1.25, is searched in
                        ' NorthNeighbourArea, the northern area directly above, where latitude 0
                        ' is row 1.
                        If currentRow.RowLat + GridRow.difBetweenRows < currentArea.EndLat Then
                            northPoint = Me.GetClosestGridPointObj(currentRow.RowLat + GridRow.difBetweenRows, closestPoint.PointLon, currentArea)
                        Else
                            northPoint = Me.GetClosestGridPointObj(currentRow.RowLat + GridRow.difBetweenRows, closestPoint.PointLon, northNeighbouringArea)
                        End If
                        neighbours.Add("north", northPoint)

                        ' Below StartLat, the search goes to SouthNeighbourArea, the southern area
                        ' across the pole. Above StartLat, it stays in this area. Exactly on
                        ' StartLat, reached from the row at -88.75, the neighbour is a fixed point
                        ' at the (StartLat, StartLon) corner with number 1 in its ID.
                        If currentRow.RowLat - GridRow.difBetweenRows < currentArea.StartLat Then
                            'only one of the neigbours are in the neigbouring area
                            southPoint = Me.GetClosestGridPointObj(currentRow.RowLat - GridRow.difBetweenRows, closestPoint.PointLon, southNeighbouringArea)
                            neighbours.Add("south", southPoint)
                        ElseIf currentRow.RowLat - GridRow.difBetweenRows > currentArea.StartLat Then
                            southPoint = Me.GetClosestGridPointObj(currentRow.RowLat - GridRow.difBetweenRows, closestPoint.PointLon, currentArea)
                            neighbours.Add("south", southPoint)
                        ElseIf currentRow.RowLat - GridRow.difBetweenRows = currentArea.StartLat Then
                            'oitside area.. very special case
                            southPoint = New GridPoint(currentArea.StartLat, currentArea.StartLon)
                            southPoint.PointID = currentArea.AreaNumber.ToString() & "/" & CStr(1)
                            neighbours.Add("south", southPoint)
                        End If
                End Select
        End Select
        Return neighbours
    End Function


    ''' <summary>
    ''' Returns the nearest point's number minus one, which is the zero-based numbering of
    ''' GetAllPointsInTheArea. When GetClosestGridPointObj returns Nothing, reading PointNumber
    ''' raises a NullReferenceException.
    ''' </summary>
    Public Function GetClosestGridPoint(ByVal currentLat As Double, ByVal currentLon As Double, ByVal area As GridArea) As Integer

        'Find the rownr for the latitude value closest to the vesselposition then loop through 
        'the points in the row to find the closest point

        Dim closestPoint As GridPoint = GetClosestGridPointObj(currentLat, currentLon, area)
        Return closestPoint.PointNumber - 1

    End Function
    ''' <summary>
    ''' Integer variant that numbers the first point east of the position as accumPointNumbers + k,
    ''' not + k + 1, and returns what GridPoint.GetClosestPoint gives for it. Here a longitude of
    ''' exactly 330 is not folded. If no row or point matches, the function ends without Return and
    ''' yields 0, the Integer default.
    ''' </summary>
    Public Function GetClosestGridPointold(ByVal currentLat As Double, ByVal currentLon As Double, ByVal area As GridArea) As Integer

        'Relevant for an area larger than 90 degrees only
        'Find the rownr for the latitude value closest to the vesselposition then loop through 
        'the points in the row to find the closest point bu comparing each gridpoint to an intermediate point
        'in the middle of two points

        Dim closestGridRow As GridRow
        Dim gridPointNumber As Integer = 0
        Dim accumPointNumbers As Integer = 0
        If currentLon < -30 Then
            currentLon = currentLon + 360
        End If
        If currentLon <= 360 AndAlso currentLon > 330 Then
            currentLon = currentLon - 360
        End If
        For rowNr As Integer = 1 To 73
            Dim row As New GridRow(rowNr, area.Hemisphere)
            row.RowLat = area.StartLat + GridRow.difBetweenRows * (rowNr - 1)
            If currentLat < row.RowLat Then
                Dim closestRow As Integer
                closestRow = row.GetClosestRowNr(currentLat)

                closestGridRow = New GridRow(closestRow, area.Hemisphere)
                accumPointNumbers = GetNumberOfPointsInRowsBefore(closestRow, area.Hemisphere)
                gridPointNumber = accumPointNumbers
                Dim absPointNumber As Integer

                For pointNr As Integer = 1 To closestGridRow.NumberOfPoints - 1
                    Dim lonpos As Double = area.StartLon + closestGridRow.DifBetweenPoints * pointNr
                    absPointNumber = gridPointNumber + 1
                    If currentLon < lonpos Then

                        Dim northorSouthPoint As New GridPoint(closestGridRow.RowLat, lonpos)
                        northorSouthPoint.PointNumber = absPointNumber
                        Dim closestpoint As Integer = northorSouthPoint.GetClosestPoint(currentLon, closestGridRow.DifBetweenPoints)
                        Return closestpoint

                    End If
                    gridPointNumber = gridPointNumber + 1
                Next pointNr

            End If
        Next rowNr

    End Function

    ''' <summary>
    ''' Search shared by GetClosestGridPoint and GetNeighbours: it runs the same row and point scan
    ''' as GetClosestPointWithNeighbours but returns only the nearest GridPoint with its number and
    ''' ID. It returns Nothing when the latitude is at or above the area's last row, or when the
    ''' longitude is at or past EndLon.
    ''' </summary>
    Private Function GetClosestGridPointObj(ByVal currentLat As Double, ByVal currentLon As Double, ByVal area As GridArea) As GridPoint
        Dim closestPoint As GridPoint
        Dim closestGridRow As GridRow
        Dim gridPointNumber As Integer = 0
        Dim absPointNumber As Integer
        Dim accumPointNumbers As Integer = 0
        If currentLon < -30 Then
            currentLon = currentLon + 360
        End If
        If currentLon <= 360 AndAlso currentLon >= 330 Then
            currentLon = currentLon - 360
        End If
        For rowNr As Integer = 1 To 73
            Dim row As New GridRow(rowNr, area.Hemisphere)
            row.RowLat = area.StartLat + GridRow.difBetweenRows * (rowNr - 1)
            If currentLat < row.RowLat Then
                Dim closestRow As Integer
                closestRow = row.GetClosestRowNr(currentLat)

                closestGridRow = New GridRow(closestRow, area.Hemisphere)
                accumPointNumbers = GetNumberOfPointsInRowsBefore(closestRow, area.Hemisphere)
                gridPointNumber = accumPointNumbers
                For pointNr As Integer = 1 To closestGridRow.NumberOfPoints - 1
                    Dim lonPos As Double = area.StartLon + closestGridRow.DifBetweenPoints * pointNr
                    absPointNumber = gridPointNumber + 1
                    If currentLon < lonPos Then
                        Dim northorSouthPoint As New GridPoint(closestGridRow.RowLat, lonPos)
                        northorSouthPoint.PointNumber = absPointNumber + 1
                        If northorSouthPoint.IsClosestPoint(currentLon, closestGridRow.DifBetweenPoints) = True Then
                            'closestpoint
                            closestPoint = northorSouthPoint
                            closestPoint.PointNumber = northorSouthPoint.PointNumber
                        Else
                            'northorSouthPoint is not the closest point
                            closestPoint = New GridPoint(closestGridRow.RowLat, lonPos - closestGridRow.DifBetweenPoints)
                            closestPoint.PointNumber = northorSouthPoint.PointNumber - 1
                            If closestPoint.PointNumber = 0 Then
                                closestPoint.PointNumber = 1
                            End If
                        End If
                        closestPoint.PointID = area.AreaNumber.ToString() & "/" & closestPoint.PointNumber.ToString
                        Return closestPoint
                    End If
                    gridPointNumber = gridPointNumber + 1
                Next pointNr

            End If
        Next rowNr
        Return Nothing
    End Function

End Class
''' <summary>
''' One 90-by-90-degree block of the grid. The constructor that takes a GRID_Area fills the borders,
''' hemisphere and four neighbouring areas from a fixed table, while the parameterless constructor
''' leaves every field at its default.
''' </summary>
Public Class GridArea

    Private _startLat As Double
    Private _endLat As Double
    Private _startLon As Double
    Private _endLon As Double
    Private _areaNr As GRID_Area

    Private _hemisphere As Hemisphere
    Private _westNeighbour As GRID_Area
    Private _eastNeighbour As GRID_Area
    Private _northNeighbour As GRID_Area
    Private _southNeighbour As GRID_Area
    ''' <summary>
    ''' Rows per area; 73 rows 1.25 degrees apart span 72 * 1.25 = 90 degrees of latitude, from
    ''' StartLat to EndLat.
    ''' </summary>
    Public Const numberOfRows As Integer = 73
    ''' <summary>
    ''' Setting AreaNumber after construction does not rerun SetAreaBorders, so the borders and
    ''' neighbours keep the values of the constructor's area.
    ''' </summary>
    Public Property AreaNumber() As GRID_Area
        Get
            Return _areaNr
        End Get
        Set(ByVal Value As GRID_Area)
            _areaNr = Value

        End Set
    End Property

    Public ReadOnly Property EastNeighbourArea() As GRID_Area
        Get
            Return _eastNeighbour
        End Get
    End Property

    Public ReadOnly Property NorthNeighbourArea() As GRID_Area
        Get
            Return _northNeighbour
        End Get
    End Property

    Public ReadOnly Property SouthNeighbourArea() As GRID_Area
        Get
            Return _southNeighbour
        End Get
    End Property

    Public ReadOnly Property WestNeighbourArea() As GRID_Area
        Get
            Return _westNeighbour
        End Get
    End Property

    Public Property StartLat() As Double
        Get
            Return _startLat
        End Get
        Set(ByVal Value As Double)
            _startLat = Value
        End Set
    End Property

    Public Property StartLon() As Double
        Get
            Return _startLon
        End Get
        Set(ByVal value As Double)
            _startLon = value
        End Set
    End Property

    Public Property EndLat() As Double
        Get
            Return _endLat
        End Get
        Set(ByVal value As Double)
            _endLat = value
        End Set
    End Property
    Public Property EndLon() As Double
        Get
            Return _endLon
        End Get
        Set(ByVal value As Double)
            _endLon = value
        End Set


    End Property
    Public Property Hemisphere() As Hemisphere
        Set(ByVal value As Hemisphere)
            _hemisphere = value
        End Set
        Get
            Return _hemisphere
        End Get

    End Property

    Public Sub New(ByVal areaNr As GRID_Area)
        _areaNr = areaNr
        SetAreaBorders()

    End Sub
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Works on the enum's underlying integer, whereas point IDs use AreaNumber.ToString(), the
    ''' member name.
    ''' </summary>
    Public Function GetAreaNr() As Integer
        Return AreaNumber + 37
    End Function

    ''' <summary>
    ''' Northern areas cover latitudes 0..90 and southern areas -90..0, each spanning 90 degrees of
    ''' longitude from -30, 60, 150 or 240. Northern areas run eastward 37, 38, 39, 40 and back to
    ''' 37; their north neighbour is the area across the pole, and their south neighbour is the area
    ''' directly below. Southern areas take the area directly above as north neighbour and the area
    ''' across the pole as south neighbour. A value matching no case leaves every field at its
    ''' default.
    ''' </summary>
    Private Sub SetAreaBorders()
        Select Case _areaNr
            Case GRID_Area.Area_37


                _startLat = 0
                _endLat = 90
                _startLon = -30
                _endLon = 60
                _hemisphere = Hemisphere.North
                _westNeighbour = GRID_Area.Area_40
                _eastNeighbour = GRID_Area.Area_38
                _northNeighbour = GRID_Area.Area_39
                _southNeighbour = GRID_Area.Area_41

            Case GRID_Area.Area_38
                _startLat = 0
                _endLat = 90
                _startLon = 60
                _endLon = 150
                _hemisphere = Hemisphere.North
                _westNeighbour = GRID_Area.Area_37
                _eastNeighbour = GRID_Area.Area_39
                _northNeighbour = GRID_Area.Area_40
                _southNeighbour = GRID_Area.Area_42

            Case GRID_Area.Area_39
                _startLat = 0
                _endLat = 90
                _startLon = 150
                _endLon = 240
                _hemisphere = Hemisphere.North
                _westNeighbour = GRID_Area.Area_38
                _eastNeighbour = GRID_Area.Area_40
                _northNeighbour = GRID_Area.Area_37
                _southNeighbour = GRID_Area.Area_43

            Case GRID_Area.Area_40
                _startLat = 0
                _endLat = 90
                _startLon = 240
                _endLon = 330
                _hemisphere = Hemisphere.North
                _westNeighbour = GRID_Area.Area_39
                _eastNeighbour = GRID_Area.Area_37
                _northNeighbour = GRID_Area.Area_38
                _southNeighbour = GRID_Area.Area_44

            Case GRID_Area.Area_41
                _startLat = -90
                _endLat = 0
                _startLon = -30
                _endLon = 60
                _hemisphere = Hemisphere.South
                _westNeighbour = GRID_Area.Area_44
                _eastNeighbour = GRID_Area.Area_42
                _northNeighbour = GRID_Area.Area_37
                _southNeighbour = GRID_Area.Area_43

            Case GRID_Area.Area_42
                _startLat = -90
                _endLat = 0
                _startLon = 60
                _endLon = 150
                _hemisphere = Hemisphere.South
                _westNeighbour = GRID_Area.Area_43
                _eastNeighbour = GRID_Area.Area_41
                _northNeighbour = GRID_Area.Area_38
                _southNeighbour = GRID_Area.Area_44

            Case GRID_Area.Area_43
                _startLat = -90
                _endLat = 0
                _startLon = 150
                _endLon = 240
                _hemisphere = Hemisphere.South
                _westNeighbour = GRID_Area.Area_42
                _eastNeighbour = GRID_Area.Area_44
                _northNeighbour = GRID_Area.Area_39
                _southNeighbour = GRID_Area.Area_41
            Case GRID_Area.Area_44
                _startLat = -90
                _endLat = 0
                _startLon = 240
                _endLon = 330
                _hemisphere = Hemisphere.South
                _westNeighbour = GRID_Area.Area_43
                _eastNeighbour = GRID_Area.Area_41
                _northNeighbour = GRID_Area.Area_40
                _southNeighbour = GRID_Area.Area_42
        End Select
    End Sub

    
    ''' <summary>
    ''' Writes each row's point count and the running total for the given hemisphere, which need not
    ''' be this area's own; the last total is the point count of an area in that hemisphere.
    ''' </summary>
    Public Sub PrintAllPointsInTheRows(ByVal hemisphere As Hemisphere)

        Dim accumPointNumbers As Integer = 0
        Dim row As GridRow
        For rowNr As Integer = 1 To numberOfRows
            row = New GridRow(rowNr, hemisphere)
            Console.WriteLine("Row nr= " & rowNr & " points in the row " & row.NumberOfPoints)
            accumPointNumbers = accumPointNumbers + row.NumberOfPoints
            Console.WriteLine("Accumulated points= " & accumPointNumbers)

        Next


    End Sub
    ''' <summary>
    ''' Lists every point of the area row by row, including both edge points, numbered from 0, which
    ''' is one lower than the numbering of the search methods. Row latitudes come from the
    ''' hemisphere through GridRow, so northern lists run from the equator to the pole and southern
    ''' lists from the pole to the equator.
    ''' </summary>
    Public Function GetAllPointsInTheArea() As List(Of GridPoint)

        Dim listOfPoints As New List(Of GridPoint)

        Dim lat As Double = StartLat
        Dim lon As Double = StartLon
        Dim gridpointnr As Integer = 0

        For rowNr As Integer = 1 To numberOfRows

            Dim row As New GridRow(rowNr, Me.Hemisphere)
            lat = row.RowLat
            For pointNr As Integer = 0 To row.NumberOfPoints - 1
                ' The last pointNr, NumberOfPoints - 1, gives StartLon + 90, the EndLon edge,
                ' which the eastern area lists again as its first point.
                lon = StartLon + (pointNr * row.DifBetweenPoints)
                Dim gp As New GridPoint(lat, lon)
                gp.PointNumber = gridpointnr
                listOfPoints.Add(gp)
                Dim awv As String = AreaNumber.ToString.Substring(5)
                Dim lbl As String = awv & "-" & gridpointnr & "-"

                gridpointnr = gridpointnr + 1
            Next pointNr
            lon = StartLon

        Next rowNr
        Return listOfPoints
    End Function
End Class

''' <summary>
''' Represents rows in a gridarea
''' </summary>
''' <remarks></remarks>
Public Class GridRow

    'The grids in the DMI-gribfiles have row numbers from
    'number 1 to 73. This maintains to both the hemisphere
    'In the GIL_system one areas consist of a part of the earth

    Private _rowNumber As Integer
    'The latitude row position of the row
    Private _rowLat As Double
    'The number of points in the row
    Private _numberOfPoints As Integer
    'The difference in degrees between two adjacent points in the row
    Private _difBetweenPoints As Double

    ''' <summary>
    ''' Selects the latitude formula in SetLat: rows count from 0 degrees in the north and from -90
    ''' in the south.
    ''' </summary>
    Private _hemisphere As Hemisphere

    Public Const difBetweenRows As Double = 1.25 'grades

    Public Property rowNumber() As Integer
        Get
            Return _rowNumber
        End Get
        Set(ByVal Value As Integer)
            _rowNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting RowLat does not recompute NumberOfPoints or DifBetweenPoints; both keep the values
    ''' derived from the constructor's latitude.
    ''' </summary>
    Public Property RowLat() As Double
        Get
            Return _rowLat
        End Get
        Set(ByVal Value As Double)
            _rowLat = Value
        End Set
    End Property

    Public ReadOnly Property NumberOfPoints() As Integer
        Get
            Return _numberOfPoints
        End Get

    End Property

    Public Property DifBetweenPoints() As Double
        Get
            Return _difBetweenPoints
        End Get
        Set(ByVal Value As Double)
            _difBetweenPoints = Value
        End Set
    End Property

    ''' <summary>
    ''' Without SetLat the latitude stays 0, so this row gets the equator's 73 points, 1.25 degrees
    ''' apart.
    ''' </summary>
    Public Sub New()
        SetNumberOfPOints()
        SetDifferenceBetweenPoints()
    End Sub

    ''' <summary>
    ''' The three calls must run in this order, because the point count uses the latitude and the
    ''' spacing uses the point count.
    ''' </summary>
    Public Sub New(ByVal rowNr As Integer, ByVal hemisphere As Hemisphere)
        _rowNumber = rowNr
        _hemisphere = hemisphere
        SetLat()
        SetNumberOfPOints()
        SetDifferenceBetweenPoints()
    End Sub
    ''' <summary>
    ''' Called on the first row above currentlat, it returns this row when currentlat is within half
    ''' a row spacing (0.625) and the row below otherwise. Example: northern row 3 at 2.5 gives row
    ''' 3 for 2.0 (0.5 away) and row 2 for 1.5 (1.0 away); a distance of exactly 0.625 also picks
    ''' the lower row.
    ''' </summary>
    Public Function GetClosestRowNr(ByVal currentlat As Double) As Integer

        Dim closestRowNr As Integer = 0
        If Abs(RowLat - currentlat) < difBetweenRows / 2 Then
            closestRowNr = rowNumber
        Else
            closestRowNr = rowNumber - 1
        End If
        Return closestRowNr
    End Function

    Private Sub SetNumberOfPOints()
        ' The count scales with cos(latitude), and CInt rounds halves to even. Latitude 0 gives
        ' 73.5, rounded to 74 and capped at 73; latitude 60 gives 37.5, rounded to 38; latitude
        ' ±90 gives 1.5, rounded to 2. Rows therefore hold from 73 points at the equator down to 2
        ' at the poles.
        _numberOfPoints = CInt(3 / 2 + 72 * System.Math.Cos(_rowLat * System.Math.PI / 180))
        If _numberOfPoints > 73 Then
            _numberOfPoints = 73
        End If
    End Sub

    Private Sub SetDifferenceBetweenPoints()

        ' The points span the area's 90 degrees of longitude with both edges included, so there
        ' are NumberOfPoints - 1 gaps: 73 points lie 1.25 apart, 38 lie 90/37 ≈ 2.43 apart, and 2
        ' lie 90 apart.
        _difBetweenPoints = 90 / (NumberOfPoints - 1)
    End Sub

    ''' <summary>
    ''' Row 1 lies on the equator in the north and on the south pole in the south, which matches the
    ''' StartLat of the shown areas; a hemisphere matching neither case leaves the latitude at 0.
    ''' </summary>
    Private Sub SetLat()
        Select Case _hemisphere
            Case Hemisphere.North
                _rowLat = (_rowNumber - 1) * difBetweenRows
            Case Hemisphere.South
                _rowLat = -90 + (_rowNumber - 1) * difBetweenRows

        End Select
    End Sub

End Class
End Namespace
