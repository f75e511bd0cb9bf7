' Fetches wind direction, wind speed and temperature for a position, flight level and time, either
' for one point or for a list of MetPoint objects. Each request asks the shared GrbFileReader for
' the files for that time and checks their smallest coverage against the position. It then either
' computes the values through PointData or fills all three with 999. The reader is created once in
' the constructor, and CloseFS follows a successful single point and the end of a whole list.
Imports Grb2Fastrouting.DMIFILES
Public Class Grb2FstController
    Private _metPoint As MetPoint
    Private _metPoints As ArrayList
    Private _grbReader As GrbFileReader

    Public Sub New(ByVal filesDir As String)
        _grbReader = New GrbFileReader(filesDir)
    End Sub

    Public ReadOnly Property MetPointData() As MetPoint
        Get
            Return _metPoint
        End Get
    End Property


    ''' <summary>
    ''' The result is kept in _metPoint and read back through MetPointData; when files fall short or
    ''' the reader reports the calculation impossible, a new MetPoint carries 999 in each value.
    ''' </summary>
    Public Sub ProcessMetData_OnePosition(ByVal lat As Double, ByVal lon As Double, ByVal fl As Integer, ByVal currentTime As DateTime)
        Dim filesAll As ArrayList
        Dim minCoverage As Coverage
        Dim enoughFiles As Boolean

        filesAll = _grbReader.GetFileNames((currentTime))
        minCoverage = _grbReader.GetMinAvailableCoverage(filesAll)
        enoughFiles = _grbReader.CoverageOK(minCoverage, lat, lon)
        If _grbReader.CalculationImpossible = False AndAlso enoughFiles Then
            _metPoint = GetDataForOnePoint(lat, lon, fl, currentTime, filesAll)
            _grbReader.CloseFS()
        Else
            _metPoint = New MetPoint(lat, lon, fl, currentTime)
            _metPoint.WindDirection = 999
            _metPoint.WindSpeed = 999
            _metPoint.Temperature = 999
        End If

    End Sub
    ''' <summary>
    ''' Starts a fresh list on each call, so results from an earlier call are not kept in this
    ''' object.
    ''' </summary>
    Public Function GetMetData_Array(ByVal positions As ArrayList) As ArrayList
        _metPoints = New ArrayList
        GetDataForArray(positions)
        Return _metPoints
    End Function
    ''' <summary>
    ''' Any exception from PointData, including from FindEllrodIndex, ends with 999 in all three
    ''' values and a message box, so callers always get a MetPoint back.
    ''' </summary>
    Private Function GetDataForOnePoint(ByVal lat As Double, ByVal lon As Double, ByVal fl As Integer, ByVal timeDT As DateTime, ByVal fileNames As ArrayList) As MetPoint
        Dim result As New MetPoint(lat, lon, fl, timeDT)
        Dim pointInfo As PointData

        Try
            ' Clamps to 50-529: the tables' levels run from 50 to 530, and a level is read between
            ' the two standard levels around it, so it stays below the top one.
            If fl > 529 Then fl = 529
            If fl < 50 Then fl = 50  '850mb FL on wind winder files don't cover 0 elev points, e.g. Halifax, Gusto
            pointInfo = New PointData(lat, lon, fl, timeDT, fileNames, _grbReader)
            result.WindDirection = pointInfo.WindDirection
            result.WindSpeed = pointInfo.WindSpeed
            result.Temperature = pointInfo.Temperature
            pointInfo.FindEllrodIndex()
        Catch ex As Exception
            result.WindDirection = 999
            result.WindSpeed = 999
            result.Temperature = 999
            MsgBox("Error calculating Wind/T data " & ex.ToString)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Each item must be a MetPoint, and one result is added per item in input order. On success a
    ''' new MetPoint takes the item's place in the output; on failure the input object itself is set
    ''' to 999 and added.
    ''' </summary>
    Private Sub GetDataForArray(ByVal positions As ArrayList)
        Dim point As MetPoint
        Dim filesAll As ArrayList
        Dim minCoverage As Coverage
        Dim enoughFiles As Boolean
        For i = 0 To positions.Count - 1
            point = positions.Item(i)

            filesAll = _grbReader.GetFileNames((point.TIME))
            minCoverage = _grbReader.GetMinAvailableCoverage(filesAll)
            enoughFiles = _grbReader.CoverageOK(minCoverage, point.LAT, point.LON)
            If _grbReader.CalculationImpossible = False AndAlso enoughFiles Then
                point = GetDataForOnePoint(point.LAT, point.LON, point.FL, point.TIME, filesAll)
            Else
                point.WindDirection = 999
                point.WindSpeed = 999
                point.Temperature = 999
            End If

            _metPoints.Add(point)
        Next
        _grbReader.CloseFS()
    End Sub

End Class
