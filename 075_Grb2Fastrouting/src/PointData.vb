' Computes wind direction, wind speed, temperature and a deformation value for one latitude,
' longitude and flight level from byte records read through a GrbFileReader, and can then add an
' Ellrod turbulence index. The constructor does all the reading: it finds the standard levels
' either side of the flight level, then reads one file, or two files and interpolates between them
' by time. Within a file, a non-standard level is interpolated vertically, and the max-wind level
' joins the wind pair when it lies between the two standard levels. Deformation is the mean of
' wind differences to four neighbouring grid points.
Imports Grb2Fastrouting.DMIFILES
Imports Grb2Fastrouting.GRIDSYSTEM

Public Class PointData

#Region "Private Members"
    ''' <summary>
    ''' Bundles one point's decoded direction, speed and temperature, and derives integer U and V
    ''' wind components once, in the constructor.
    ''' </summary>
    Private Class GrbPackage
#Region "Private Members"
        Private pWD_data As Integer
        Private pWS_data As Integer
        Private pT_data As Integer
        Private pV_data As Integer
        Private pU_data As Integer
        Private pDef As Double
#End Region

#Region "Properties"
        Public Property WD_data() As Integer
            Get
                Return pWD_data
            End Get
            Set(ByVal value As Integer)
                pWD_data = value
            End Set
        End Property
        Public Property WS_data() As Integer
            Get
                Return pWS_data
            End Get
            Set(ByVal value As Integer)
                pWS_data = value
            End Set
        End Property
        Public Property T_data() As Integer
            Get
                Return pT_data
            End Get
            Set(ByVal value As Integer)
                pT_data = value
            End Set
        End Property
        ''' <summary>
        ''' Set only by ConvertWindData during construction, so later changes through WD_data or
        ''' WS_data leave U_data and V_data as they were.
        ''' </summary>
        Public ReadOnly Property U_data() As Integer
            Get
                Return pU_data
            End Get
        End Property
        Public ReadOnly Property V_data() As Integer
            Get
                Return pV_data
            End Get
        End Property

        Public Property Deformation As Double
            Get
                Return pDef
            End Get
            Set(value As Double)
                pDef = value
            End Set
        End Property

#End Region

#Region "Constructor"
        ''' <summary>
        ''' Callers pass Nothing for deformation when they need only the components; for a Double
        ''' that is 0, the same as omitting it.
        ''' </summary>
        Public Sub New(windDir As Integer, windSpeed As Integer, temperature As Integer, Optional deformation As Double = 0)
            pWD_data = windDir
            pWS_data = windSpeed
            pT_data = temperature
            pDef = deformation
            ConvertWindData()
        End Sub
#End Region

#Region "Private Methods"
        ''' <summary>
        ''' Turns the direction into an angle of 270 minus it and divides the speed by the constant,
        ''' rounding with CInt; e.g. direction 180 and speed 20 give angle 90 and speed 10, so U = 0
        ''' and V = 10.
        ''' </summary>
        Private Sub ConvertWindData()
            Dim degree = 270 - pWD_data
            Dim speed_con = CInt(CInt(pWS_data) / 1.945522529)
            ' Angles of 0 or below move up by 360; e.g. direction 300 gives −30, then 330, and
            ' direction 270 gives 0, then 360, which leaves cosine and sine unchanged.
            If degree < 1 Then
                degree = 360 + degree
            End If
            ' CInt rounds each component to a whole number, taking halves to even.
            pU_data = CInt(speed_con * Math.Cos(degToRad(degree)))
            pV_data = CInt(speed_con * Math.Sin(degToRad(degree)))
        End Sub

#End Region

#Region "Public Methods"
        Public Shared Function radToDeg(ByVal rad As Double) As Double
            Return rad * (180 / Math.PI)
        End Function
        Public Shared Function degToRad(ByVal deg As Double) As Double
            Return deg * (Math.PI / 180)
        End Function
#End Region
    End Class

    Private _lat As Double
    Private _lon As Double
    Private _fl As Integer
    Private _windDir As Integer
    Private _windSpeed As Integer
    Private _temperature As Integer
    Private _currentDT As DateTime
    Private _currentFileName As String
    Private _nextFileName As String
    ''' <summary>
    ''' Passed unchanged to the two extra PointData built in FindEllrodIndex, together with
    ''' pFileNames.
    ''' </summary>
    Private _grbReader As GrbFileReader
    Private _windDeformation As Double
    Private _ellrodIndex As Double
    ''' <summary>
    ''' One or two names: the first is read for the current time, the optional second is the next
    ''' file used for time interpolation.
    ''' </summary>
    Private pFileNames As ArrayList
    ''' <summary>
    ''' Standard levels at or below and above _fl, set in the constructor; deformation for a
    ''' non-standard level is interpolated between them.
    ''' </summary>
    Private pUpperLevel As Level_Name
    Private pLowerLevel As Level_Name
#End Region


#Region "Constructor"
    ''' <summary>
    ''' Position, level, reader and time must be set before FindTwoFLToInterpolate and
    ''' FindCurrentData, which read them; all file reading happens here.
    ''' </summary>
    Public Sub New(ByVal Lat As Double, ByVal Lon As Double, ByVal fl As Integer, ByVal currentDT As DateTime, ByVal fileNames As ArrayList, ByVal grbReader As GrbFileReader)
        pFileNames = fileNames
        _grbReader = grbReader
        _lat = Lat
        _lon = Lon
        _fl = fl
        ' Example: fl 120 gives the pair 100 and 140, which GetLevel maps to pressure levels.
        Dim flArray = FindTwoFLToInterpolate()
        pLowerLevel = DMIFILES.CustomFilesCalculator.GetLevel(CInt(flArray(0)))
        pUpperLevel = DMIFILES.CustomFilesCalculator.GetLevel(CInt(flArray(1)))

        _currentDT = currentDT
        _currentFileName = CType(fileNames(0), String)
        ' With a single name _nextFileName stays Nothing, which FindCurrentData treats as one-file
        ' data.
        If fileNames.Count = 2 Then
            _nextFileName = CType(fileNames(1), String)
        End If
        FindCurrentData()
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Setters only overwrite fields; nothing is re-read or recomputed, and FindEllrodIndex uses
    ''' whatever values are current.
    ''' </summary>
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

    Public Property Temperature() As Integer
        Get
            Return _temperature
        End Get
        Set(ByVal Value As Integer)
            _temperature = Value
        End Set
    End Property

    Public Property WindDef As Double
        Get
            Return _windDeformation
        End Get
        Set(value As Double)
            _windDeformation = value
        End Set
    End Property

    ''' <summary>
    ''' Stays 0 until FindEllrodIndex runs; the constructor does not compute it.
    ''' </summary>
    Public Property EllrodIndex As Double
        Get
            Return _ellrodIndex
        End Get
        Set(value As Double)
            _ellrodIndex = value
        End Set
    End Property
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Builds two more PointData at fl + 20 (at most FL529) and fl − 20 (at least FL50), each
    ''' reading its files in full.
    ''' </summary>
    Public Sub FindEllrodIndex()
        ' The neighbours stay inside the files' levels: the lower at or above FL50, the lowest, the
        ' upper below FL530, the highest.
        Dim WPAboveFL = New PointData(_lat, _lon, Math.Min(_fl + 20, 529), _currentDT, pFileNames, _grbReader)
        Dim WPBelowFL = New PointData(_lat, _lon, Math.Max(_fl - 20, 50), _currentDT, pFileNames, _grbReader)
        ' Values are repacked only to obtain U and V components for the shear calculation.
        Dim WP = New GrbPackage(_windDir, _windSpeed, _temperature)
        Dim WPAbove As New GrbPackage(WPAboveFL.WindDirection, WPAboveFL.WindSpeed, WPAboveFL.Temperature)
        Dim WPBelow As New GrbPackage(WPBelowFL.WindDirection, WPBelowFL.WindSpeed, WPBelowFL.Temperature)
        Dim h = 609.6

        Dim vWindShearAbove As Double
        Dim vWindShearBelow As Double

        ' Shear is taken between this point and each neighbour with the same h, and the two are
        ' averaged below.
        vWindShearBelow = CustomFilesCalculator.FindVerticalWindShear(WP.V_data, WP.U_data, WPBelow.V_data, WPBelow.U_data, h)
        vWindShearAbove = CustomFilesCalculator.FindVerticalWindShear(WP.V_data, WP.U_data, WPAbove.V_data, WPAbove.U_data, h)

        Dim Dm As Double

        Dm = _windDeformation

        Dim Vfl As Integer
        ' Divided by the same constant as in ConvertWindData and rounded by CInt.
        Vfl = CInt(_windSpeed / 1.945522529)

        Dim VwindShear As Double

        VwindShear = (vWindShearAbove + vWindShearBelow) / 2

        Dim ellrod As Double
        ' Vfl / 45 is floating-point division; e.g. Dm 4, mean shear 6 and Vfl 45 give 24.
        ellrod = Dm * VwindShear * (Vfl / 45)
        _ellrodIndex = ellrod
        Console.WriteLine("LAT=" & _lat & " LON= " & _lon)
        Console.WriteLine("FL= " & _fl)

        Console.WriteLine("EllrodIndex = " & ellrod)
        ' Only the printed warning depends on this threshold; the index is stored either way.
        If ellrod >= 80 Then
            Console.WriteLine("SEVERE TURB!!!  EllrodIndex= " & ellrod)

        End If
    End Sub

#End Region

#Region "Private Methods"

    Private Sub FindCurrentData()
        'Only 1 file for past or forecast
        If _nextFileName = "" Then
            Dim pack = FindOneFileData(_currentFileName)
            _windDir = pack.WD_data
            _windSpeed = pack.WS_data
            _temperature = pack.T_data
            _windDeformation = pack.Deformation

            'Two files for past&forecast
        Else
            FindTimeInterpolatedData()
        End If
    End Sub

    ''' <summary>
    ''' Three cases: a standard level is read directly, the max-wind level reads its own wind record
    ''' and interpolates temperature, and any other level is interpolated vertically. Direction
    ''' bytes are doubled and temperature bytes lowered by 100, e.g. bytes 45 and 130 give 90 and
    ''' 30.
    ''' </summary>
    Private Function FindOneFileData(ByRef fileName As String) As GrbPackage
        Dim Def As Double
        Dim WD_data, WS_data, T_data As Integer
        ' Read first because it decides between the max-wind and interpolated cases.
        Dim maxWindFL = FindMaxWindFL(fileName)
        Dim level = CustomFilesCalculator.GetLevel(_fl)
        If IsStandardLevel(_fl) Then
            WD_data = _grbReader.ReadByteFromFile(GetRecordNumber(CustomElements.WindDirection, level), fileName) * 2
            WS_data = _grbReader.ReadByteFromFile(GetRecordNumber(CustomElements.WindSpeed, level), fileName)
            T_data = _grbReader.ReadByteFromFile(GetRecordNumber(CustomElements.Temperature, level), fileName) - 100
            Def = FindDeformationOneFile(fileName, level)
        Else
            ' Only reached for non-standard levels, so a max-wind level that falls on a standard
            ' level is read from that level's records.
            If maxWindFL = _fl Then
                WD_data = _grbReader.ReadByteFromFile(GetRecordNumber(CustomElements.WindDirection, Level_Name.MaxWind), fileName) * 2
                WS_data = _grbReader.ReadByteFromFile(GetRecordNumber(CustomElements.WindSpeed, Level_Name.MaxWind), fileName)
                T_data = FindTemperatureInterpolatedVertically(fileName)
                Def = FindDeformationOneFile(fileName, level)
            Else
                Dim pack = FindInterpolatedVertically(fileName, maxWindFL)
                WD_data = pack.WD_data
                WS_data = pack.WS_data
                T_data = pack.T_data
                Def = pack.Deformation
            End If
        End If
        Return (New GrbPackage(WD_data, WS_data, T_data, Def))
    End Function

    ''' <summary>
    ''' Reads the central wind at the nearest grid point and returns the mean of the deformations
    ''' toward its west, east, north and south neighbours; e.g. 4, 2, 6 and 0 give 3.
    ''' </summary>
    Private Function FindDeformationOneFile(ByVal fileName As String, ByVal level As Level_Name) As Double
        Dim wd, ws, t As Integer
        Dim deformOne, deformTwo, deformThree, deformFour As Double
        Dim resOfLog As String
        Dim groupOfifLog As New Dictionary(Of String, GridPoint)

        Try
            Dim grid = New GRIDSYSTEM.GridSystem
            Dim relevantArea = grid.FindRelevantArea(_lat, _lon)
            ' Indexed below with the keys current, west, east, north and south; a missing key
            ' raises KeyNotFoundException, which the Catch replaces.
            groupOfifLog = grid.GetClosestPointWithNeighbours(_lat, _lon, relevantArea)
            Dim centralPoint = groupOfifLog("current")
            Dim currentPointID = centralPoint.PointID
            Dim currentPointNumber As Integer = centralPoint.PointNumber


            ' The two characters at index 5 of the PointID give the number passed to GetArea, so
            ' the record block follows the point's own area.
            Dim areaNum = CustomFilesCalculator.GetArea(CInt(currentPointID.Substring(5, 2)))
            Dim currentGridArea = New GridArea(areaNum)

            wd = _grbReader.ReadByteFromFile(GetRecordNumber(CustomElements.WindDirection, currentGridArea, currentPointNumber, level), fileName) * 2
            ws = _grbReader.ReadByteFromFile(GetRecordNumber(CustomElements.WindSpeed, currentGridArea, currentPointNumber, level), fileName)
            t = _grbReader.ReadByteFromFile(GetRecordNumber(CustomElements.Temperature, currentGridArea, currentPointNumber, level), fileName) - 100
            Dim centralPackage = New GrbPackage(wd, ws, t, Nothing)

            Dim westNeighbour = groupOfifLog("west")
            deformOne = GetDeforamtionOneDirection(centralPackage, westNeighbour, fileName, level)

            Dim eastNeighbour = groupOfifLog("east")
            deformTwo = GetDeforamtionOneDirection(centralPackage, eastNeighbour, fileName, level)

            Dim northNeighbour = groupOfifLog("north")
            deformThree = GetDeforamtionOneDirection(centralPackage, northNeighbour, fileName, level)

            Dim southNeighbour = groupOfifLog("south")
            deformFour = GetDeforamtionOneDirection(centralPackage, southNeighbour, fileName, level)
            resOfLog = " lat=" & _lat & " lon=" & _lon & " west " & westNeighbour.PointID & " east " & eastNeighbour.PointID & " north " & northNeighbour.PointID & " south " & southNeighbour.PointID

        Catch exc As Exception
            ' Any failure in lookup, parsing or reading leaves as a new Exception with this fixed
            ' message and no inner exception.
            Throw New Exception("Turbulence Calculation Exception")
        End Try

        Return (deformOne + deformTwo + deformThree + deformFour) / 4
    End Function

    ''' <summary>
    ''' The parts are dU − dV and dU + dV, so the result is √2·√(dU² + dV²); e.g. dU = 3, dV = −1
    ''' gives √20 ≈ 4.47.
    ''' </summary>
    Private Function GetDeforamtionOneDirection(ByVal currentData As GrbPackage, ByVal neighbour As GridPoint, ByVal fileName As String, ByVal level As Level_Name) As Double
        Dim windUCentral = currentData.U_data
        Dim windVCentral = currentData.V_data
        Dim defPartU, defPartV, windSpeedDef As Double
        Dim wd, ws, t As Integer

        Dim neighbourID = neighbour.PointID
        Dim neighbourPointNumber As Integer = neighbour.PointNumber
        ' Area comes from the neighbour's own ID, so a neighbour across an area border is read
        ' from its area's block.
        Dim areaNum = CustomFilesCalculator.GetArea(CInt(neighbourID.Substring(5, 2)))
        Dim currentGridArea = New GridArea(areaNum)

        wd = _grbReader.ReadByteFromFile(GetRecordNumber(CustomElements.WindDirection, currentGridArea, neighbourPointNumber, level), fileName) * 2
        ws = _grbReader.ReadByteFromFile(GetRecordNumber(CustomElements.WindSpeed, currentGridArea, neighbourPointNumber, level), fileName)
        t = _grbReader.ReadByteFromFile(GetRecordNumber(CustomElements.Temperature, currentGridArea, neighbourPointNumber, level), fileName) - 100
        Dim neighbourPackage = New GrbPackage(wd, ws, t, Nothing)

        Dim windUneibur = neighbourPackage.U_data
        Dim windVneibur = neighbourPackage.V_data

        ' Both differences are central minus neighbour, so swapping the two points gives the same
        ' magnitude.
        defPartU = (windUCentral - windUneibur) - (windVCentral - windVneibur)
        defPartV = (windUCentral - windUneibur) + (windVCentral - windVneibur)
        windSpeedDef = -(windUCentral - windUneibur) - (windVCentral - windVneibur)

        Return Math.Sqrt((defPartU ^ 2) + (defPartV ^ 2))
    End Function

    ''' <summary>
    ''' Reads both files completely, then weights each value by the time elapsed since the first
    ''' file's hour.
    ''' </summary>
    Private Sub FindTimeInterpolatedData()
        Dim packageOne = FindOneFileData(_currentFileName)
        Dim packageTwo = FindOneFileData(_nextFileName)
        Dim n As Integer = 36
        Dim fraction As Integer
        ' Characters at index 6 and 7 of the current file name are parsed as that file's hour.
        Dim hour As Integer = CInt(_currentFileName.Substring(6, 2))

        ' Counts ten-minute steps since that hour, so 36 steps span 360 minutes; e.g. hour 06 and
        ' time 08:25 give 145 / 10 = 14.5, which Math.Round takes to 14, halves going to even.
        fraction = CInt(Math.Round(((_currentDT.Hour - hour) * 60 + _currentDT.Minute) / 10))
        _windDir = InterpolateWindDir(packageOne.WD_data, packageTwo.WD_data, fraction, n)
        _windSpeed = InterpolateValue(packageOne.WS_data, packageTwo.WS_data, fraction, n)
        _temperature = InterpolateValue(packageOne.T_data, packageTwo.T_data, fraction, n)

        Dim defOne = packageOne.Deformation
        Dim defTwo = packageTwo.Deformation
        ' CInt rounds both deformations to whole numbers before InterpolateElement sees them, e.g.
        ' 4.5 becomes 4.
        _windDeformation = CustomFilesCalculator.InterpolateElement(CInt(defOne), CInt(defTwo), fraction, n)
    End Sub

    ''' <summary>
    ''' Wind uses a pair that may include the max-wind level, read from the MaxWind record when not
    ''' standard. Temperature and deformation use the standard pair, and deformation is weighted
    ''' with that standard pair's fraction and n.
    ''' </summary>
    Private Function FindInterpolatedVertically(ByRef fileName As String, ByRef maxWindFL As Integer) As GrbPackage
        'Two closest FL, that encloses FL of custom point
        Dim twoFL = FindTwoFLToInterpolateWind(maxWindFL)
        Dim FL1 = CInt(CInt(twoFL(0)))
        Dim FL2 = CInt(CInt(twoFL(1)))

        Dim level1 As Level_Name
        Dim level2 As Level_Name

        ' A bound that is not a standard level can only be the max-wind level put in by
        ' FindTwoFLToInterpolateWind, so its data comes from the MaxWind records.
        If IsStandardLevel(FL1) Then
            level1 = CustomFilesCalculator.GetLevel(FL1)
        Else
            level1 = Level_Name.MaxWind
        End If

        If IsStandardLevel(FL2) Then
            level2 = CustomFilesCalculator.GetLevel(FL2)
        Else
            level2 = Level_Name.MaxWind
        End If

        Dim defFL1, defFL2 As Double
        'Values for two FL
        Dim wind_dir1 = _grbReader.ReadByteFromFile(GetRecordNumber(CustomElements.WindDirection, level1), fileName) * 2
        Dim wind_dir2 = _grbReader.ReadByteFromFile(GetRecordNumber(CustomElements.WindDirection, level2), fileName) * 2

        Dim wind_speed1 = _grbReader.ReadByteFromFile(GetRecordNumber(CustomElements.WindSpeed, level1), fileName)
        Dim wind_speed2 = _grbReader.ReadByteFromFile(GetRecordNumber(CustomElements.WindSpeed, level2), fileName)

        ' Example: _fl 320 with the pair 300 and 330 gives n = 30 and fraction = 20, two thirds of
        ' the way from the first value to the second.
        Dim n As Integer = FL2 - FL1
        Dim fraction As Integer = _fl - FL1

        Dim interpolatedDir As Integer = InterpolateWindDir(wind_dir1, wind_dir2, fraction, n)
        Dim interpolatedSpeed As Integer = InterpolateValue(wind_speed1, wind_speed2, fraction, n)

        Dim interpolatedTemp = FindTemperatureInterpolatedVertically(fileName)

        defFL1 = FindDeformationOneFile(fileName, pLowerLevel)
        defFL2 = FindDeformationOneFile(fileName, pUpperLevel)

        Dim deformation As Double
        Dim defFLs = FindTwoFLToInterpolate()
        ' defFL1 and defFL2 are Double, so the Double overload runs and the result is not rounded.
        deformation = InterpolateValue(defFL1, defFL2, _fl - CInt(defFLs(0)), CInt(defFLs(1)) - CInt(defFLs(0)))

        Return New GrbPackage(interpolatedDir, interpolatedSpeed, interpolatedTemp, deformation)
    End Function

    ''' <summary>
    ''' Interpolates temperature linearly between the standard levels either side of _fl; e.g. _fl
    ''' 120 between 100 at −20 and 140 at −36 gives −20 + round(20 × −16 / 40) = −28.
    ''' </summary>
    Private Function FindTemperatureInterpolatedVertically(ByRef fileName As String) As Integer
        Dim twoFL = FindTwoFLToInterpolate()
        Dim FL_temp1 = CInt(twoFL(0))
        Dim FL_temp2 = CInt(twoFL(1))
        Dim level1 = CustomFilesCalculator.GetLevel(FL_temp1)
        Dim level2 = CustomFilesCalculator.GetLevel(FL_temp2)

        Dim n As Integer = FL_temp2 - FL_temp1
        Dim fraction As Integer = _fl - FL_temp1

        Dim temp1 = _grbReader.ReadByteFromFile(GetRecordNumber(CustomElements.Temperature, level1), fileName) - 100
        Dim temp2 = _grbReader.ReadByteFromFile(GetRecordNumber(CustomElements.Temperature, level2), fileName) - 100

        Return InterpolateValue(temp1, temp2, fraction, n)
    End Function

    ''' <summary>
    ''' Crosses north by lifting the smaller direction by 360 when one is above 270 and the other
    ''' below 90; e.g. 350 to 10 at fraction 3 of 4 lifts 10 to 370, gives 350 + 15 = 365, then 5.
    ''' </summary>
    Private Function InterpolateWindDir(ByVal wd1 As Integer, ByVal wd2 As Integer, ByVal fraction As Integer, ByVal n As Integer) As Integer
        Dim direction As Integer
        If wd1 > 270 AndAlso wd2 < 90 Then
            wd2 = 360 + wd2
        End If
        If wd2 > 270 AndAlso wd1 < 90 Then
            wd1 = 360 + wd1
        End If
        direction = CInt(wd1 + Math.Round(CDbl((fraction * (wd2 - wd1)) / n)))
        ' Only values above 360 wrap, so a result of exactly 360 stays 360 rather than 0.
        If direction > 360 Then
            direction = direction - 360
        End If

        Return direction
    End Function

    ''' <summary>
    ''' The / operator yields a Double even for integers, and Math.Round takes halves to even; e.g.
    ''' 10 to 15 at fraction 1 of 2 gives 2.5, rounded to 2, so 12. With n = 0 the division gives
    ''' infinity or NaN and CInt throws OverflowException.
    ''' </summary>
    Private Function InterpolateValue(ByVal value1 As Integer, ByVal value2 As Integer, ByVal fraction As Integer, ByVal n As Integer) As Integer
        Dim interpolatedValue As Integer

        interpolatedValue = CInt(value1 + Math.Round(CDbl((fraction * (value2 - value1)) / n)))

        Return interpolatedValue
    End Function

    ''' <summary>
    ''' Same formula without rounding; with n = 0 it returns infinity or NaN instead of throwing.
    ''' </summary>
    Private Function InterpolateValue(ByVal value1 As Double, ByVal value2 As Double, ByVal fraction As Integer, ByVal n As Integer) As Double
        Dim interpolatedValue As Double

        interpolatedValue = value1 + (fraction * (value2 - value1)) / n

        Return interpolatedValue
    End Function

    ''' <summary>
    ''' Record of the grid point nearest the position: the unit offset for element, level and area
    ''' plus the closest grid point number. A new GridSystem and area lookup run on every read.
    ''' </summary>
    Private Function GetRecordNumber(ByVal element As CustomElements, ByVal level As Level_Name) As Integer
        Dim grid = New GRIDSYSTEM.GridSystem
        Dim relevantArea = grid.FindRelevantArea(_lat, _lon)
        Dim currentPntNum = grid.GetClosestGridPoint(_lat, _lon, relevantArea)
        Dim du = New DataUnit

        du.level = level
        ' Qualified because GRIDSYSTEM declares a GRID_Area with the same members and both
        ' namespaces are imported here.
        du.Area = CType(relevantArea.AreaNumber, DMIFILES.GRID_Area)
        du.element = element

        Return du.offset + currentPntNum
    End Function

    ''' <summary>
    ''' Addresses an explicit area and point number, adding one to the point number, which the
    ''' position-based overload does not do.
    ''' </summary>
    Private Function GetRecordNumber(ByVal element As CustomElements, ByVal area As GridArea, ByVal recordNumberInUnit As Integer, ByVal level As Level_Name) As Integer
        Dim du = New DataUnit
        du.level = level
        du.Area = CType(area.AreaNumber, DMIFILES.GRID_Area)
        du.element = element

        Return du.offset + recordNumberInUnit + 1
    End Function

    ''' <summary>
    ''' Compares FL with every FL value except the last, FL_MAXWIND, by the three digits after FL_;
    ''' e.g. 300 is standard and 310 is not.
    ''' </summary>
    Private Function IsStandardLevel(ByVal FL As Integer) As Boolean
        For i = 0 To System.Enum.GetValues(GetType(DMIFILES.FL)).Length - 2
            If FL = CInt(System.Enum.GetValues(GetType(DMIFILES.FL)).GetValue(i).ToString.Substring(3, 3)) Then
                Return True
            End If
        Next
        Return False
    End Function

    'read max wind flight level from grb file 
    Private Function FindMaxWindFL(ByRef filename As String) As Integer
        Dim record = GetRecordNumber(CustomElements.FL_Height, Level_Name.MaxWind)
        ' The byte is doubled, e.g. 165 gives 330, so only even flight levels come back.
        Return _grbReader.ReadByteFromFile(record, filename) * 2
    End Function

    ''' <summary>
    ''' Starts from the same standard pair as FindTwoFLToInterpolate and narrows it when the
    ''' max-wind level lies strictly between the two; e.g. _fl 320 in 300–340 with max wind 330
    ''' gives 300–330, and _fl 335 gives 330–340.
    ''' </summary>
    Private Function FindTwoFLToInterpolateWind(ByVal maxWindFL As Integer) As ArrayList
        Dim two_fls As New ArrayList
        Dim floor As Integer
        Dim ceil As Integer
        For i = 0 To System.Enum.GetValues(GetType(DMIFILES.FL)).Length - 2
            If two_fls.Count = 0 Then
                floor = CInt(System.Enum.GetValues(GetType(DMIFILES.FL)).GetValue(i).ToString.Substring(3, 3))

                If _fl < floor Then
                    ceil = CInt(System.Enum.GetValues(GetType(DMIFILES.FL)).GetValue(i - 1).ToString.Substring(3, 3))
                    two_fls.Add(ceil)
                    two_fls.Add(floor)
                End If
            End If
        Next

        'checking if interpolation area is into relevant area (say 300/310 not between 200 and 300)
        If maxWindFL < CInt(two_fls(1)) AndAlso maxWindFL > CInt(two_fls(0)) Then
            ' _fl never equals maxWindFL here, since FindOneFileData handles that case before
            ' calling in.
            If _fl > maxWindFL Then
                two_fls(0) = maxWindFL
            Else
                two_fls(1) = maxWindFL
            End If
        End If

        Return two_fls
    End Function

    ''' <summary>
    ''' Returns the first standard level above _fl and the one before it, lower first, so lower ≤
    ''' _fl &lt; upper; e.g. 140 gives 140 and 180. Below 50 GetValue(-1) throws, and from 530 up
    ''' the list stays empty.
    ''' </summary>
    Private Function FindTwoFLToInterpolate() As ArrayList
        Dim two_fls As New ArrayList
        Dim floor As Integer
        Dim ceil As Integer
        For i = 0 To System.Enum.GetValues(GetType(DMIFILES.FL)).Length - 2
            ' Once a pair is added, later iterations skip, so only the first level above _fl
            ' counts.
            If two_fls.Count = 0 Then
                floor = CInt(System.Enum.GetValues(GetType(DMIFILES.FL)).GetValue(i).ToString.Substring(3, 3))

                If _fl < floor Then
                    ceil = CInt(System.Enum.GetValues(GetType(DMIFILES.FL)).GetValue(i - 1).ToString.Substring(3, 3))
                    two_fls.Add(ceil)
                    two_fls.Add(floor)
                End If
            End If
        Next

        Return two_fls

    End Function

#End Region

End Class
