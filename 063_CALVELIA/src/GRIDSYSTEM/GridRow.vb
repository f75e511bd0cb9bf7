Namespace GRIDSYSTEM
''' <summary>
''' One latitude row in a hemisphere. Rows 1-73 are 1.25 degrees apart, so 72 * 1.25 = 90 degrees
''' from the first row to the last.
''' </summary>
Public Class GridRow
#Region "public properties and variables"
    ''' <summary>
    ''' Degrees latitude between two points in a grib file - both x & y direction 
    ''' the first row is -90 degrees -0.7125 and the second is -90 -0.7125 + 1/4 degrees [DMI reference].
    ''' Use NumberOfPoints between first and last
    ''' </summary>
    ''' <remarks></remarks>
    Public Const difBetweenRows As Double = 1.25
    Public Property rowNumber As Integer
    Public Property RowLat As Double
    Public ReadOnly Property NumberOfPoints As Integer
        Get
            Return _numberOfPoints
        End Get
    End Property
    Public Property DifBetweenPoints As Double

#End Region

    ''' <summary>
    ''' RowLat stays 0 here, so this gives an equator row of 73 points spaced 1.25 degrees apart.
    ''' </summary>
    Public Sub New()
        SetNumberOfPOints()
        SetDifferenceBetweenPoints()
    End Sub
    Public Sub New(ByVal rowNr As Integer, ByVal hemisphere As Hemisphere)
        Me._rowNumber = rowNr
        Me._hemisphere = hemisphere
        ' SetLat must run first because the point count depends on the latitude.
        SetLat()
        SetNumberOfPOints()
        SetDifferenceBetweenPoints()
    End Sub
    ''' <summary>
    ''' Returns the row number closest to currentLat
    ''' </summary>
    ''' <param name="currentlat"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetClosestRowNr(ByVal currentlat As Double) As Integer
        Dim RowNr As Integer = 0

        'if latDiff < itude different between points then no interpolation is made. That is the targetwdt is closest to a true grid point (in the x direction)
        If Math.Abs(Me.RowLat - currentlat) < difBetweenRows / 2 Then
            RowNr = Me.rowNumber

        Else 'value between grid points - interpolate later
            RowNr = Me.rowNumber - 1
        End If
        Return RowNr
    End Function
    ''' <summary>
    ''' The number of points - called nx or nxmax depending on the grid system used, that is
    ''' the number of points on the rowNr in question - The DMI file has 73 rows and the number of points on the equator is
    ''' 73 - for each though parallel the number of points are less than 73 - 90 is always 1 and 80 is always 9
    ''' The points in between is fx 22 degrees 49,5 for row 2 - 6 degrees then 14 at 42 degrees (row =14) and at hitt
    ''' the pattern is visible.
    '''  </summary>
    ''' <remarks>Result derived from the Grads model [equatorialWdth=72 - the number of grids on the equator = width of equator =180 degrees</remarks>
    Private Sub SetNumberOfPOints()
        'nxmax=Math.round(1.5+72cos(currentLat*2*pi/360) ~ 2-72*pi*currentLat/360=2-72*pi*currentLat/9000=
        _numberOfPoints = Math.Round(1.5 + 72 * Math.Cos(_rowLat * Math.PI / 180))
        If _numberOfPoints > 73 Then
            _numberOfPoints = 73
        End If
    End Sub
    Private Sub SetDifferenceBetweenPoints()
        ' 90 / (73 - 1) = 1.25 degrees at the equator. For latitudes within +/-90 the count is at
        ' least 2, so the divisor is never 0.
        _difBetweenPoints = 90 / (NumberOfPoints - 1)
    End Sub
#Region "Private functions"

    ''' <summary>
    ''' Set the latitude of the current row to the beginning of the area [depending on the hemisphere]
    ''' and subsequantely set the latitude of the row by adding 1.25 * rowNumber -1 for each row
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetLat()
        'The latitude of row 1 is 0 degrees in the northern hemisphere and -90 degrees in the southern hemisphere (1.25*(1-1))
        Select Case _hemisphere
            Case Hemisphere.North
                ' North: row 1 is at 0 and row 73 at 90. South: row 1 is at -90 and row 73 at 0.
                ' Any other hemisphere value leaves 0.
                _rowLat = (_rowNumber - 1) * difBetweenRows
            Case Hemisphere.South
                _rowLat = -90 + (_rowNumber - 1) * difBetweenRows
            Case Else

        End Select
    End Sub
#End Region
#Region "private variables"

    Private _numberOfPoints As Integer
    Private _hemisphere As Hemisphere

#End Region
End Class
End Namespace
