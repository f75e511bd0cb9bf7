' Works out a CALVELIA value for each flight segment from the forecast wind at its start point.
' CALVELIAController holds a machine-wide named mutex per batch, gets forecast file names for each
' segment's time from GrbwDate and Service, and passes FcstPointWind's wind, the great-circle
' course and distance and the segment's TAS to Calculator.FindCALVELIA, storing the result in the
' segment. FcstPointWind reads everything in its constructor: it finds the grid area and nearest
' point, then reads wind bytes at DataUnit offsets, from one standard level or interpolated by
' level and, with two files, by time. Service's shared streams are closed after each batch.
Imports System.IO

Public Class CALVELIAController
    Private _CALVELIA As Double
    Private _CALVELIAArray As List(Of clsCALVELIA)
    Private pInterpolate As Boolean
    ''' <summary>
    ''' A named mutex is shared by every process on the machine that opens the same name, so batches
    ''' from separate application instances run one at a time; False means it starts unowned.
    ''' </summary>
    Private mut As New System.Threading.Mutex(False, "CALVELIAMutex")
    Private Const pMutexTimeout As Integer = 10 * 60 * 1000 ' timeout after 10 mins

    ''' <summary>
    ''' Resets Service's shared stream dictionary and flag, and stores the directory with a trailing
    ''' backslash so file names can be appended directly.
    ''' </summary>
    Public Sub New(ByVal filesDir As String, ByVal interpolate As Boolean)

        pInterpolate = interpolate

        Service.gribfiles = New Dictionary(Of String, FileStream)
        Service.CalculationImpossible = False
        If filesDir.EndsWith("\") Then
            Service.grbDirectory = filesDir
        Else
            Service.grbDirectory = filesDir & "\"
        End If
    End Sub

    ''' <summary>
    ''' Wraps one segment in a list so the same locking and file handling apply; any exception
    ''' becomes False.
    ''' </summary>
    Public Function CalculateCALVELIA(ByRef segment As clsCALVELIA) As Boolean
        Try
            Dim CALVELIASegments As New List(Of clsCALVELIA)
            CALVELIASegments.Add(segment)
            Return (CalculateCALVELIA(CALVELIASegments))
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Each segment's CALVELIA is written in place; False means the mutex wait timed out or
    ''' something threw, and segments handled before the failure keep their new values.
    ''' </summary>
    Public Function CalculateCALVELIA(ByRef segments As List(Of clsCALVELIA)) As Boolean
        Dim timedOut As Boolean = False
        Try
            ' use this mutex to force serialization of critical code, so that only
            ' one instance of the application accesses the same code
            ' at the same time.
            timedOut = Not mut.WaitOne(pMutexTimeout)
            ' Returning here still runs Finally, where timedOut skips CloseFS and ReleaseMutex;
            ' releasing a mutex this thread does not own would throw ApplicationException.
            If timedOut Then Return False

            Dim fileNames As List(Of String)
            Dim dtg As List(Of String)
            Dim grid As clsCALVELIA
            For i As Integer = 0 To segments.Count - 1
                grid = segments(i)
                dtg = GrbwDate.FindDmiFileTimes(grid.CALVELIATime, pInterpolate)
                fileNames = Service.GetFileNames(dtg)
                ' The flag is read straight after GetFileNames for this segment, and a set flag
                ' gives the segment 0 without reading any wind.
                If Service.CalculationImpossible = False Then
                    grid.CALVELIA = GetCALVELIA(grid, fileNames)
                Else
                    grid.CALVELIA = 0
                End If
            Next
            Return True
        Catch
            Return False
        Finally
            If Not timedOut Then
                ' Streams are closed before the mutex is released, so the next holder does not
                ' inherit open streams from this batch.
                Service.CloseFS()
                ' release mutex for others to use
                mut.ReleaseMutex()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Wind is sampled only at the start point and time. A zero-length segment returns 0 before any
    ''' file read, and the 50-530 clamp is written back into segment.flightLevel. Any failure is
    ''' rethrown carrying its full text, which the caller turns into False.
    ''' </summary>
    Private Function GetCALVELIA(ByRef segment As clsCALVELIA, ByVal fileNames As List(Of String)) As Double
        If segment.startLat = segment.endLat AndAlso segment.startLon = segment.endLon Then
            Return 0.0      'No need to calculate if the 2 coordinates are equal
        End If

        Try
            'Make sure flightLevel is within boundaries, between 50 and 530
            If segment.flightLevel > 530 Then
                segment.flightLevel = 530

            ElseIf segment.flightLevel < 50 Then
                segment.flightLevel = 50
            End If

            Dim wd, ws As Integer
            ' The constructor reads the files at once, so file errors surface here.
            Dim currentWind As New FcstPointWind(segment.startLat, segment.startLon, segment.flightLevel, segment.CALVELIATime, fileNames, pInterpolate)

            wd = currentWind.WindDirection
            ws = currentWind.WindSpeed
            Dim gcDist As Double = Calculator.FindGCDistanceInNM(segment.startLat, segment.startLon, segment.endLat, segment.endLon)
            Dim gcCrs As Double = Calculator.FindGCCourse(segment.startLat, segment.startLon, segment.endLat, segment.endLon)
            Return Calculator.FindCALVELIA(segment.TAS, ws, gcCrs, wd, gcDist)

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
End Class

''' <summary>
''' Looks up the forecast wind at one point, flight level and time; every read happens in the
''' constructor, and the results are then taken from WindDirection and WindSpeed.
''' </summary>
Public Class FcstPointWind
    Private _lat, _lon As Double
    Private _fl As Integer
    Private _windDir, _windSpeed As Integer
    Private _currentDT As DateTime
    Private _currentFileName, _nextFileName As String
    Private pInterpolate As Boolean

    Private pLocalRecordNumber As Integer
    Private pArea As GRIDSYSTEM.GridArea

    ''' <summary>
    ''' fileNames must hold at least one name; a second is used only when exactly two are given,
    ''' otherwise _nextFileName stays Nothing.
    ''' </summary>
    Public Sub New(ByVal Lat As Double, ByVal Lon As Double, ByVal fl As Integer, ByVal currentDT As DateTime, ByVal fileNames As List(Of String), ByVal interpolate As Boolean)
        pInterpolate = interpolate
        _lat = Lat
        _lon = Lon
        _fl = fl
        _currentDT = currentDT
        _currentFileName = fileNames(0)
        If fileNames.Count = 2 Then
            _nextFileName = fileNames(1)
        End If
        SetLocalRecordNumber()
        FindCurrentData()
    End Sub

    Public Property WindDirection() As Integer
        Get
            Return _windDir
        End Get
        Set(ByVal Value As Integer)
            _windDir = Value
        End Set
    End Property

    Public Property WindSpeed() As Integer
        Get
            Return _windSpeed
        End Get
        Set(ByVal Value As Integer)
            _windSpeed = Value
        End Set
    End Property

    ''' <summary>
    ''' Must run before any GetRecordNumber call, since both the area and the grid point index feed
    ''' each record number.
    ''' </summary>
    Private Sub SetLocalRecordNumber()
        Dim gridSys As New GRIDSYSTEM.GridSystem
        pArea = gridSys.FindRelevantArea(_lat, _lon)
        pLocalRecordNumber = gridSys.FindClosestGridPoint(_lat, _lon, pArea)
    End Sub

    Private Sub FindCurrentData()

        Dim wdws As WindData
        Const INTERPOLATE_IN_TIME = True        'on/off button for interpolation in time

        ' Case Not INTERPOLATE_IN_TIME is Case False: without interpolation only the first file at
        ' the nearest standard level is read; with it, one file gives vertical interpolation and
        ' two add interpolation in time.
        Select Case pInterpolate
            Case Not INTERPOLATE_IN_TIME
                wdws = FindNonInterpolatedData(_currentFileName)
                _windDir = wdws.wd_data
                _windSpeed = wdws.ws_data
                Return

            Case INTERPOLATE_IN_TIME
                ' A Nothing string compares equal to an empty one in Visual Basic, so a single
                ' file name lands here too.
                If _nextFileName = "" Then
                    wdws = FindOneFileData(_currentFileName)
                    _windDir = wdws.wd_data
                    _windSpeed = wdws.ws_data
                    Return
                End If
                FindTimeInterpolatedData()
                Return
        End Select
    End Sub

    Private Function FindNonInterpolatedData(ByRef filename As String) As WindData

        Dim levelName As DMIFILES.Level_Name
        ' A non-standard level is rounded to the nearest standard one by GetESADFL before
        ' GetLevel, so GetLevel only sees values it maps. The direction byte is doubled; the speed
        ' byte is used as read.
        If IsStandardLevel(_fl) Then
            levelName = DMIFILES.CustomFilesCalculator.GetLevel(_fl)
        Else
            levelName = DMIFILES.CustomFilesCalculator.GetLevel((GetESADFL(_fl)))
        End If
        Dim wd As Integer = (Service.ReadByteFromFile(GetRecordNumber(DMIFILES.CustomElements.WindDirection, levelName), filename)) * 2
        Dim ws As Integer = Service.ReadByteFromFile(GetRecordNumber(DMIFILES.CustomElements.WindSpeed, levelName), filename)        ' in knots ?

        Return New WindData(wd, ws)
    End Function

    Private Function FindOneFileData(ByRef filename As String) As WindData

        ' Read before the branch because it decides whether _fl is served by the MaxWind level or
        ' by interpolation.
        Dim maxWindFL As Integer = FindMaxWindFL(filename)
        Dim wd, ws As Integer

        If IsStandardLevel(_fl) Then
            Dim levelName As DMIFILES.Level_Name = DMIFILES.CustomFilesCalculator.GetLevel(_fl)
            wd = (Service.ReadByteFromFile(GetRecordNumber(DMIFILES.CustomElements.WindDirection, levelName), filename)) * 2
            ws = Service.ReadByteFromFile(GetRecordNumber(DMIFILES.CustomElements.WindSpeed, levelName), filename)        ' in knots ?
        ElseIf maxWindFL = _fl Then
            wd = (Service.ReadByteFromFile(GetRecordNumber(DMIFILES.CustomElements.WindDirection, DMIFILES.Level_Name.MaxWind), filename)) * 2
            ws = Service.ReadByteFromFile(GetRecordNumber(DMIFILES.CustomElements.WindSpeed, DMIFILES.Level_Name.MaxWind), filename)        ' in knots ?
        Else
            'EI FIMN, interpoloidaan arvot 2:sta lähimmästä tasosta akkumulaattoriensa ja omavaltaisten 
            'kokeiluideoidensa mukaan.
            Dim wdws As WindData = FindInterpolatedVertically(filename, maxWindFL)
            wd = wdws.wd_data
            ws = wdws.ws_data
        End If

        Return New WindData(wd, ws)

    End Function

    Private Sub FindTimeInterpolatedData()

        ' Each file goes through the full single-file lookup, including vertical interpolation,
        ' before the two results are blended.
        Dim wdws1 As WindData = FindOneFileData(_currentFileName)
        Dim wdws2 As WindData = FindOneFileData(_nextFileName)
        ' 36 ten-minute steps put the second file 360 minutes after the first; a Fraction of 36
        ' returns the second file's values.
        Const NUMBER_OF_FRACTIONS As Integer = 36 '10 min

        ' GETTING THE DMI FILE FORECAST TIME IN ORDER TO CALCULATE "FRACTION"
        Dim MinFcstT As Integer = _currentFileName.Substring(6, 2)
        Dim Fraction As Integer
        ' Whole ten-minute steps since the earlier file's forecast hour, read from characters 6-7
        ' of its name. At 14:35 with hour 12, (2*60+35)/10 = 15.5, and assigning to Integer rounds
        ' half to even, giving 16. The hour difference wraps past midnight, so the file is
        ' assumed to be less than a day older than the segment time.
        Fraction = ((((_currentDT.Hour - MinFcstT) + 24) Mod 24) * 60 + _currentDT.Minute) / 10

        ' INTERPOLATE WIND - direction
        _windDir = InterpolateWindDir(wdws1.wd_data, wdws2.wd_data, Fraction, NUMBER_OF_FRACTIONS)

        ' INTERPOLATE WIND - speed
        _windSpeed = InterpolateWindSpeed(wdws1.ws_data, wdws2.ws_data, Fraction, NUMBER_OF_FRACTIONS)

    End Sub

    ''' <summary>
    ''' Linear interpolation between the bracketing levels: for _fl 200 between 180 and 240, fl = 20
    ''' and fl_Diff = 60, so speeds 40 and 70 give 40 + Round(20 * 30 / 60) = 50. A bracket that is
    ''' not a standard level is the max wind level and is read from MaxWind.
    ''' </summary>
    Private Function FindInterpolatedVertically(ByRef fileName As String, ByRef maxWindFL As Integer) As WindData
        Dim interpolationFLs As ArrayList = FindTwoFLToInterpolate(maxWindFL)
        Dim FL1, FL2 As Integer
        Dim level1, level2 As DMIFILES.Level_Name
        Dim fl_Diff, fl, wd, ws As Integer

        FL1 = CInt(interpolationFLs(0))
        FL2 = CInt(interpolationFLs(1))

        If IsStandardLevel(FL1) Then
            level1 = DMIFILES.CustomFilesCalculator.GetLevel(FL1)
        Else
            level1 = DMIFILES.Level_Name.MaxWind
        End If

        If IsStandardLevel(FL2) Then
            level2 = DMIFILES.CustomFilesCalculator.GetLevel(FL2)
        Else
            level2 = DMIFILES.Level_Name.MaxWind
        End If
        Dim wd1 As Integer = (Service.ReadByteFromFile(GetRecordNumber(DMIFILES.CustomElements.WindDirection, level1), fileName)) * 2
        Dim wd2 As Integer = (Service.ReadByteFromFile(GetRecordNumber(DMIFILES.CustomElements.WindDirection, level2), fileName)) * 2

        Dim ws1 As Integer = Service.ReadByteFromFile(GetRecordNumber(DMIFILES.CustomElements.WindSpeed, level1), fileName)        ' in knots ?
        Dim ws2 As Integer = Service.ReadByteFromFile(GetRecordNumber(DMIFILES.CustomElements.WindSpeed, level2), fileName)

        'Interpolation must be bidirectional
        fl_Diff = FL2 - FL1
        fl = _fl - FL1

        wd = InterpolateWindDir(wd1, wd2, fl, fl_Diff)
        ws = InterpolateWindSpeed(ws1, ws2, fl, fl_Diff)

        Return New WindData(wd, ws)

    End Function

    ''' <summary>
    ''' When the two directions straddle north one is raised by 360 so the shorter way round is
    ''' taken: 350 and 10 become 350 and 370, and at fraction 27 of 36 the result 365 wraps to 5. A
    ''' result of exactly 360 stays 360. n must be non-zero.
    ''' </summary>
    Private Function InterpolateWindDir(ByVal wd1 As Integer, ByVal wd2 As Integer, ByVal fraction As Integer, ByVal n As Integer) As Integer

        Dim result As Integer
        If wd1 > 270 AndAlso wd2 < 90 Then wd2 += 360
        If wd2 > 270 AndAlso wd1 < 90 Then wd1 += 360

        result = wd1 + Math.Round((fraction * (wd2 - wd1)) / n)

        If result > 360 Then result -= 360
        Return result
    End Function

    Private Function InterpolateWindSpeed(ByVal ws1 As Integer, ByVal ws2 As Integer, ByVal fraction As Integer, ByVal n As Integer) As Integer

        Dim result As Integer
        ' The / operator works in Double and Math.Round rounds halves to even, so 40 + 2.5 gives
        ' 42.
        result = ws1 + Math.Round((fraction * (ws2 - ws1)) / n)
        Return result

    End Function

    ''' <summary>
    ''' The unit's first record, from DataUnit.offset, plus the grid point index inside the area;
    ''' pArea.AreaNumber is assigned to the GRID_Area-typed Area.
    ''' </summary>
    Private Function GetRecordNumber(ByVal element As DMIFILES.CustomElements, ByVal level As DMIFILES.Level_Name) As Integer

        Dim du As New DMIFILES.DataUnit
        Dim recordNumber As Integer
        du.level = level
        du.Area = pArea.AreaNumber
        du.element = element
        recordNumber = (du.offset) + pLocalRecordNumber
        Return recordNumber

    End Function

    Private Function IsStandardLevel(ByVal FL As Integer) As Boolean

        ' Parses characters 3-5 of each FL member name, so FL_050 gives 50; the member sorted last
        ' by value is left out of the check.
        Dim levels As Integer = [Enum].GetValues(GetType(DMIFILES.FL)).Length - 2

        For i As Integer = 0 To levels
            If FL = CInt([Enum].GetValues(GetType(DMIFILES.FL)).GetValue(i).ToString.Substring(3, 3)) Then Return True
        Next
        Return False

    End Function

    Private Function FindMaxWindFL(ByRef filename As String) As Integer

        ' The MaxWind level's FL_Height byte, doubled, is the flight level compared with _fl.
        Dim recordNumber As Integer = GetRecordNumber(DMIFILES.CustomElements.FL_Height, DMIFILES.Level_Name.MaxWind)
        Dim FL As Integer = (Service.ReadByteFromFile(recordNumber, filename) * 2)
        Return FL

    End Function

    ''' <summary>
    ''' Finds the first listed level above _fl and pairs it with the level before it. A level below
    ''' the first entry would index -1, and a level at or above the last checked entry leaves the
    ''' list empty. The 50-530 clamp in GetCALVELIA has to keep _fl inside the listed range.
    ''' </summary>
    Private Function FindTwoFLToInterpolate(ByVal maxWindFL As Integer) As ArrayList

        Dim FL1, FL2 As Integer
        Dim interpolationFLs As New ArrayList

        For i As Integer = 0 To ([Enum].GetValues(GetType(DMIFILES.FL)).Length - 2)
            If interpolationFLs.Count = 0 Then
                FL2 = CInt([Enum].GetValues(GetType(DMIFILES.FL)).GetValue(i).ToString.Substring(3, 3))
                If _fl < FL2 Then
                    FL1 = CInt([Enum].GetValues(GetType(DMIFILES.FL)).GetValue(i - 1).ToString.Substring(3, 3))
                    interpolationFLs.Add(FL1)
                    interpolationFLs.Add(FL2)
                End If
            End If
        Next

        'At this point, FL1 and FL2 have been defined. _FL must fall between FL1 and FL2
        If maxWindFL < interpolationFLs(1) AndAlso maxWindFL > interpolationFLs(0) Then
            'max wind FL falls between FL1 and FL2
            If _fl > maxWindFL Then
                ' The max wind level lies strictly inside the bracket, so it replaces the bound on
                ' _fl's side: for 180/240 with max wind 220, _fl 230 gets 220/240 and _fl 200 gets
                ' 180/220.
                interpolationFLs(0) = maxWindFL
            Else
                interpolationFLs(1) = maxWindFL
            End If
        End If
        Return interpolationFLs

    End Function

    ''' <summary>
    ''' Clamps to 50-530, then returns the nearest entry of Service.StandardFLList, which must be
    ''' ascending; a tie goes to the higher level, so 160 between 140 and 180 gives 180 while 150
    ''' gives 140.
    ''' </summary>
    Private Function GetESADFL(ByVal FL As Integer) As Integer

        Try
            If FL <= 50 Then Return 50
            If FL >= 530 Then Return 530

            For i As Integer = 0 To Service.StandardFLList.Count - 1
                If Service.StandardFLList(i) = FL Then Return FL
                If Service.StandardFLList(i) > FL Then
                    If (FL - Service.StandardFLList(i - 1)) < (Service.StandardFLList(i) - FL) Then
                        Return Service.StandardFLList(i - 1)
                    End If
                    Return Service.StandardFLList(i)
                End If
            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

    End Function
End Class

''' <summary>
''' Plain holder for one wind reading: direction after doubling and speed as read from file.
''' </summary>
Public Class WindData

    Public wd_data, ws_data As Integer

    Public Sub New(ByVal windDir As Integer, ByVal windSpeed As Integer)

        wd_data = windDir
        ws_data = windSpeed

    End Sub

End Class
