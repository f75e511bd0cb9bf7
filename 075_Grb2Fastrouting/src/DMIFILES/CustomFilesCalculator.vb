' Maps pressure levels to flight levels and to the elements stored for each level. It also works
' out where each data unit sits in one flat value buffer, laid out area by area, then level by
' level, then element by element, with GRIDPointsNumber values per unit. GetLevelParameters is the
' table that every count, buffer length, offset and DataUnit position is built from, so reordering
' or extending it moves every offset. The class also turns u/v wind components into speed and
' direction, derives vertical shear from them, and interpolates linearly between two values. All
' members are Shared, and the four fields are filled once from the enums when the type is first
' used.
Imports Grb2Fastrouting.GRIDSYSTEM
Namespace DMIFILES
Public Class CustomFilesCalculator
    ''' <summary>
    ''' Counts the members of the area enum; the loops below treat areas as the values 0 through
    ''' numberOfAreas - 1.
    ''' </summary>
    Public Shared numberOfAreas As Integer = [Enum].GetValues(GetType(GRID_Area)).Length    'no of areas in the file
    ''' <summary>
    ''' Counts the members of the level enum; the loops below convert the indices 0 through
    ''' numberOflevels - 1 to Level_Name.
    ''' </summary>
    Public Shared numberOflevels As Integer = [Enum].GetValues(GetType(Level_Name)).Length    'no of levels in the file
    ''' <summary>
    ''' Takes two characters starting at index 5 of the first area member's name, so Area_37 gives
    ''' "37" and then 37; a name shorter than seven characters makes Substring throw when the type
    ''' initializes.
    ''' </summary>
    Public Shared firstArea As Integer = CInt([Enum].GetValues(GetType(GRID_Area)).GetValue(0).ToString.Substring(5, 2))  'for area Area_37, take only 37
    ''' <summary>
    ''' Every data unit holds this many values, so every unit offset is a multiple of it.
    ''' </summary>
    Public Shared GRIDPointsNumber As Integer = 3447    'for DMI GRIDS: 73 rows thinned towards the poles (GridSystem.GridRow)

    ''' <summary>
    ''' Returns the elements stored for a level in storage order; an element's index in this list is
    ''' its position inside the level, as used by DataUnit.FindUnitPositionWithinOneAreaUnits.
    ''' </summary>
    Public Shared Function GetLevelParameters(ByVal level As Level_Name) As ArrayList
        Dim al As New ArrayList

        'wind dir, wind speed, temp (+ 850/02 version NOT added)
        Select Case level
            ' Each of the ten pressure levels holds the same three elements in the order
            ' direction, speed, temperature.
            Case Level_Name.Mb_850
                al.Add(CustomElements.WindDirection)
                al.Add(CustomElements.WindSpeed)
                al.Add(CustomElements.Temperature)
            Case Level_Name.Mb_700
                al.Add(CustomElements.WindDirection)
                al.Add(CustomElements.WindSpeed)
                al.Add(CustomElements.Temperature)
            Case Level_Name.Mb_600
                al.Add(CustomElements.WindDirection)
                al.Add(CustomElements.WindSpeed)
                al.Add(CustomElements.Temperature)
            Case Level_Name.Mb_500
                al.Add(CustomElements.WindDirection)
                al.Add(CustomElements.WindSpeed)
                al.Add(CustomElements.Temperature)
            Case Level_Name.Mb_400
                al.Add(CustomElements.WindDirection)
                al.Add(CustomElements.WindSpeed)
                al.Add(CustomElements.Temperature)
            Case Level_Name.Mb_300
                al.Add(CustomElements.WindDirection)
                al.Add(CustomElements.WindSpeed)
                al.Add(CustomElements.Temperature)
            Case Level_Name.Mb_250
                al.Add(CustomElements.WindDirection)
                al.Add(CustomElements.WindSpeed)
                al.Add(CustomElements.Temperature)
            Case Level_Name.Mb_200
                al.Add(CustomElements.WindDirection)
                al.Add(CustomElements.WindSpeed)
                al.Add(CustomElements.Temperature)
            Case Level_Name.Mb_150
                al.Add(CustomElements.WindDirection)
                al.Add(CustomElements.WindSpeed)
                al.Add(CustomElements.Temperature)
            Case Level_Name.Mb_100
                al.Add(CustomElements.WindDirection)
                al.Add(CustomElements.WindSpeed)
                al.Add(CustomElements.Temperature)
            Case Level_Name.MaxWind
                'wind dir, wind sp, pure-FL-height info?
                al.Add(CustomElements.WindDirection)
                al.Add(CustomElements.WindSpeed)
                al.Add(CustomElements.FL_Height)
            Case Level_Name.Tropopause
                'trop.height, trop. temp
                al.Add(CustomElements.FL_Height)
                al.Add(CustomElements.Temperature)
            ' Any other level gets an empty list, so it adds no units, buffer length or offsets,
            ' and ParametersAreLegal returns False for it.
            Case Else
        End Select

        GetLevelParameters = al
    End Function

    ''' <summary>
    ''' Exact lookup from a flight level to its pressure level; 10 and 11 are codes for the
    ''' tropopause and maximum-wind levels. A value not listed reaches the end without a Return, so
    ''' the result is Level_Name's zero value.
    ''' </summary>
    Public Shared Function GetLevel(ByVal fl As Integer) As Level_Name
        Select Case fl
            Case 50
                Return Level_Name.Mb_850
            Case 100
                Return Level_Name.Mb_700
            Case 140
                Return Level_Name.Mb_600
            Case 180
                Return Level_Name.Mb_500
            Case 240
                Return Level_Name.Mb_400
            Case 300
                Return Level_Name.Mb_300
            Case 340
                Return Level_Name.Mb_250
            Case 390
                Return Level_Name.Mb_200
            Case 450
                Return Level_Name.Mb_150
            Case 530
                Return Level_Name.Mb_100
            Case 10
                Return Level_Name.Tropopause
            Case 11
                Return Level_Name.MaxWind
        End Select
    End Function

    ''' <summary>
    ''' Rounds a flight level to the nearest pressure level; each boundary is the midpoint between
    ''' two standard levels, and the midpoint itself goes to the upper one, e.g. 75 (between 50 and
    ''' 100) gives Mb_700 while 74 gives Mb_850. The open ends map every integer somewhere,
    ''' negatives included, and tropopause or maximum wind is never returned.
    ''' </summary>
    Public Shared Function GetNearestLevel(ByVal fl As Integer) As Level_Name
        Select Case fl
            Case Is < 75 'middle at 50
                Return Level_Name.Mb_850
            Case 75 To 119 'middle at 100
                Return Level_Name.Mb_700
            Case 120 To 159 'middle at 140
                Return Level_Name.Mb_600
            Case 160 To 209 'middle at 180
                Return Level_Name.Mb_500
            Case 210 To 269 'middle at 240
                Return Level_Name.Mb_400
            Case 270 To 319 'middle at 300
                Return Level_Name.Mb_300
            Case 320 To 364 'middle at 340
                Return Level_Name.Mb_250
            Case 365 To 419 'middle at 390
                Return Level_Name.Mb_200
            Case 420 To 489 'middle at 450
                Return Level_Name.Mb_150
            Case Is >= 490 'middle at 530
                Return Level_Name.Mb_100
        End Select
    End Function

    ''' <summary>
    ''' Returns the eleven standard flight levels in ascending order; the leading 0 has no case in
    ''' GetLevel and no pressure level.
    ''' </summary>
    Public Shared Function AllStandardFL() As ArrayList
        Dim al As New ArrayList

        al.Add(0)
        al.Add(50)
        al.Add(100)
        al.Add(140)
        al.Add(180)
        al.Add(240)
        al.Add(300)
        al.Add(340)
        al.Add(390)
        al.Add(450)
        al.Add(530)
        Return al
    End Function

    ''' <summary>
    ''' Linear search of the level's element list; comparing the enum with the list's Object item is
    ''' resolved at run time. When nothing matches, the loop ends without a Return and the Boolean
    ''' default False comes back.
    ''' </summary>
    Public Shared Function ParametersAreLegal(ByVal level As Level_Name, ByVal parameter As CustomElements) As Boolean
        'returns true, if parameter can be calculated for the specified level
        Dim alParameters As ArrayList

        alParameters = GetLevelParameters(level)
        For i = 0 To alParameters.Count - 1
            If parameter = alParameters.Item(i) Then
                Return True
            End If
        Next

    End Function

    ''' <summary>
    ''' Converts a pressure level to its flight level, the reverse of FLToMb for the eleven mapped
    ''' pairs; the tropopause and any other value return 99 converted to FL.
    ''' </summary>
    Public Shared Function MbToFL(ByVal mBLevel As Level_Name) As FL
        Select Case mBLevel
            Case Level_Name.Mb_850
                Return FL.FL_050
            Case Level_Name.Mb_700
                Return FL.FL_100
            Case Level_Name.Mb_600
                Return FL.FL_140
            Case Level_Name.Mb_500
                Return FL.FL_180
            Case Level_Name.Mb_400
                Return FL.FL_240
            Case Level_Name.Mb_300
                Return FL.FL_300
            Case Level_Name.Mb_250
                Return FL.FL_340
            Case Level_Name.Mb_200
                Return FL.FL_390
            Case Level_Name.Mb_150
                Return FL.FL_450
            Case Level_Name.Mb_100
                Return FL.FL_530
            Case Level_Name.MaxWind
                Return FL.FL_MAXWIND
            Case Else
                Return 99
        End Select
    End Function

    ''' <summary>
    ''' Inverse of MbToFL; an FL member not listed returns 99 converted to Level_Name.
    ''' </summary>
    Public Shared Function FLToMb(ByVal flLevel As FL) As Level_Name
        Select Case flLevel
            Case FL.FL_050
                Return Level_Name.Mb_850
            Case FL.FL_100
                Return Level_Name.Mb_700
            Case FL.FL_140
                Return Level_Name.Mb_600
            Case FL.FL_180
                Return Level_Name.Mb_500
            Case FL.FL_240
                Return Level_Name.Mb_400
            Case FL.FL_300
                Return Level_Name.Mb_300
            Case FL.FL_340
                Return Level_Name.Mb_250
            Case FL.FL_390
                Return Level_Name.Mb_200
            Case FL.FL_450
                Return Level_Name.Mb_150
            Case FL.FL_530
                Return Level_Name.Mb_100
            Case FL.FL_MAXWIND
                Return Level_Name.MaxWind
            Case Else
                Return 99
        End Select
    End Function

    ''' <summary>
    ''' Adds GRIDPointsNumber × numberOfAreas for every element of every level, e.g. a three-element
    ''' level adds 3 × 3447 = 10341 per area. The loop also visits the index numberOflevels itself,
    ''' and an index that matches no Case gives an empty list and adds nothing. The total builds up
    ''' in the function's own return variable, which starts at 0.
    ''' </summary>
    Public Shared Function GetTotalBufferLength() As Integer
        Dim level As Level_Name
        Dim parameters As ArrayList
        Dim element As Elements
        Dim areaBuffer As Integer

        For l = 0 To numberOflevels
            level = l
            parameters = GetLevelParameters(level)
            For i = 0 To parameters.Count - 1
                element = CType(parameters.Item(i), Elements)
                areaBuffer = GRIDPointsNumber
                GetTotalBufferLength += areaBuffer * numberOfAreas
            Next
        Next
    End Function

    ''' <summary>
    ''' Sums GetUnitsAmountForTheLevel over the level indices 0 through numberOflevels inclusive,
    ''' giving the unit count over all levels and areas.
    ''' </summary>
    Public Shared Function GetTotalUnitsAmount() As Integer
        Dim levelUnits As Integer

        For i = 0 To numberOflevels
            levelUnits = GetUnitsAmountForTheLevel(i)
            GetTotalUnitsAmount += levelUnits
        Next
    End Function

    ''' <summary>
    ''' Units for one level across all areas, e.g. three elements with 8 areas give 24.
    ''' </summary>
    Public Shared Function GetUnitsAmountForTheLevel(ByVal level As Level_Name) As Integer
        Dim unitAmount As Integer
        unitAmount = GetLevelParameters(level).Count * numberOfAreas
        Return unitAmount
    End Function

    ''' <summary>
    ''' Builds one DataUnit per area, level and element in the same area-major order that DataUnit
    ''' numbers them, so the unit at list index n has absolute position n + 1. The whole list is
    ''' rebuilt on every call.
    ''' </summary>
    Public Shared Function GetAllUnits() As ArrayList
        Dim area As GRID_Area
        Dim level As Level_Name
        Dim parameters As ArrayList
        Dim element As Elements
        Dim unit As DataUnit
        Dim position As Integer
        Dim offset As Integer
        Dim data As New ArrayList

        For i = 0 To numberOfAreas - 1
            area = i
            For j = 0 To numberOflevels - 1
                level = j
                parameters = GetLevelParameters(level)
                For k = 0 To parameters.Count - 1
                    element = parameters.Item(k)
                    unit = New DataUnit
                    unit.Area = area
                    unit.element = element
                    unit.level = level
                    position = unit.FindAbsoluteUnitPosition()
                    offset = unit.offset

                    data.Add(unit)
                Next
            Next
        Next

        GetAllUnits = data
    End Function

    ''' <summary>
    ''' Takes a 1-based unit number and rebuilds every unit through GetAllUnits on each call; a
    ''' number below 1 or above the unit count makes the ArrayList throw
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public Shared Function GetUnit(ByVal unitNumber As Integer) As DataUnit
        'returns unit #  unitNumber
        Dim data As ArrayList
        data = GetAllUnits()
        GetUnit = data.Item(unitNumber - 1)
    End Function

    ''' <summary>
    ''' Maps each unit's 1-based absolute position to its value offset GRIDPointsNumber × (position
    ''' - 1), e.g. position 1 gives 0 and position 4 gives 10341.
    ''' </summary>
    Public Shared Function GetOffsetsForAllUnits() As Hashtable
        '_______________________________________________
        'starts with 1st unit and ends with the last one, but can be modified if not all parameters are included for each level
        '_______________________________________________
        Dim area As GRID_Area
        Dim level As Level_Name
        Dim parameters As ArrayList
        Dim element As CustomElements
        Dim unit As DataUnit
        Dim position As Integer
        Dim offset As Integer
        Dim data As New Hashtable

        For i = 0 To numberOfAreas - 1
            area = i
            For j = 0 To numberOflevels - 1
                level = j
                parameters = GetLevelParameters(level)
                For k = 0 To parameters.Count - 1
                    element = parameters.Item(k)
                    unit = New DataUnit
                    unit.Area = i
                    unit.element = element
                    unit.level = level
                    position = unit.FindAbsoluteUnitPosition()
                    offset = unit.offset

                    ' Hashtable.Add throws on a repeated key; keys stay distinct because each
                    ' element is taken from its own level's list, so no unit falls into the 999
                    ' not-found position.
                    data.Add(position, offset)
                Next
            Next
        Next
        GetOffsetsForAllUnits = data
    End Function

    ''' <summary>
    ''' Number of values in one area: GRIDPointsNumber for each element of each level, so a
    ''' three-element level adds 10341.
    ''' </summary>
    Public Shared Function GetAreaBuffer() As Integer
        Dim level As Level_Name
        Dim parameters As ArrayList
        Dim areaBuffer As Integer

        For i = 0 To numberOflevels - 1
            level = i
            parameters = GetLevelParameters(level)
            For j = 1 To parameters.Count
                areaBuffer = areaBuffer + GRIDPointsNumber
            Next
        Next
        GetAreaBuffer = areaBuffer
    End Function

    ''' <summary>
    ''' Start of an area's values, found by adding GetAreaBuffer once per earlier area: area 0 gives
    ''' 0 and area 2 gives twice the per-area length, the same value DataUnit.offset gives for that
    ''' area's first unit.
    ''' </summary>
    Public Shared Function GetAreaOffset(ByVal area As GRID_Area) As Integer
        Dim areaOffset As Integer

        For i As Integer = 0 To area - 1
            areaOffset = areaOffset + GetAreaBuffer()
        Next
        GetAreaOffset = areaOffset
    End Function

    ''' <summary>
    ''' Maps indices 0 to 7 onto Area_37 through Area_44; any other index leaves the return variable
    ''' at GRID_Area's zero value.
    ''' </summary>
    Public Shared Function GetArea(ByVal area As Integer) As GRIDSYSTEM.GRID_Area
        Select Case area
            Case 0
                GetArea = GRIDSYSTEM.GRID_Area.Area_37
            Case 1
                GetArea = GRIDSYSTEM.GRID_Area.Area_38
            Case 2
                GetArea = GRIDSYSTEM.GRID_Area.Area_39
            Case 3
                GetArea = GRIDSYSTEM.GRID_Area.Area_40
            Case 4
                GetArea = GRIDSYSTEM.GRID_Area.Area_41
            Case 5
                GetArea = GRIDSYSTEM.GRID_Area.Area_42
            Case 6
                GetArea = GRIDSYSTEM.GRID_Area.Area_43
            Case 7
                GetArea = GRIDSYSTEM.GRID_Area.Area_44
        End Select
    End Function

    Public Shared Function ConvertWindData(ByVal u As Integer, ByVal v As Integer) As Array
        'in DMI-GRIB files the wind information is kept as 2 components:
        'directionless for North/South, and Westerly/Easterly. Need to convert to:
        'Wind direction and Wind Speed in kts.
        '-----------------------------------------------------------------

        Dim result(1) As Integer
        Dim windDirectionDegrees As Double
        Dim windDirectionRadians As Double
        Dim windSpeed As Integer
        Dim windDirection As Integer

        ' Speed is the length of the (u, v) vector times the constant factor, rounded by
        ' Math.Round's default half-to-even rule, e.g. u = 3, v = 4 gives 5 × 1.9455 ≈ 9.73 and so
        ' 10.
        windSpeed = System.Math.Round(System.Math.Sqrt(u ^ 2 + v ^ 2) * 1.945522529#)

        ' With u equal to 0 the ratio v / u cannot be taken, so the angle is set directly; the
        ' all-zero case only writes zeros into result, which the final assignments overwrite.
        If u = 0 And v > 0 Then
            windDirectionRadians = System.Math.PI / 2
        ElseIf u = 0 And v < 0 Then
            windDirectionRadians = -System.Math.PI / 2
        ElseIf u = 0 And v = 0 Then
            result(0) = 0
            result(1) = 0
        Else
            ' Atan returns an angle between -90° and 90°, so the sign tests below move it into the
            ' right quadrant.
            windDirectionRadians = System.Math.Atan(v / u)
        End If

        ' The angle becomes whole degrees here, e.g. Atan(4 / 3) ≈ 53.13° becomes 53.
        windDirectionDegrees = Convert.ToInt16(180 * windDirectionRadians / System.Math.PI)
        ' Direction is measured counterclockwise from the positive u axis: u > 0, v = 0 gives 0
        ' and u = 0, v > 0 gives 90. With u = -3, v = 4 the raw angle is -53, so the u < 0, v > 0
        ' case gives 180 - 53 = 127.
        If u > 0 Then
            If v > 0 Then windDirection = windDirectionDegrees
            If v < 0 Then windDirection = 360 - System.Math.Abs(windDirectionDegrees)
            If v = 0 Then windDirection = 0
        End If

        If u < 0 Then
            If v > 0 Then windDirection = 180 - System.Math.Abs(windDirectionDegrees)
            If v < 0 Then windDirection = 180 + System.Math.Abs(windDirectionDegrees)
            If v = 0 Then windDirection = 180
        End If

        ' For u = 0 the direction is set straight in degrees; u = 0, v = 0 ends with direction 0.
        If u = 0 Then
            If v > 0 Then windDirection = 90
            If v < 0 Then windDirection = 270
            If v = 0 Then windDirection = 0
        End If

        ' A zero speed is reported as 1, so calm air returns speed 1 and direction 0 rather than
        ' two zeros.
        If windSpeed = 0 Then windSpeed = 1
        ' result holds speed first and direction second.
        result(0) = Convert.ToInt16(windSpeed)
        result(1) = windDirection

        Return result
    End Function

    Public Shared Function FindVerticalWindShear(ByVal V_me As Integer, ByVal U_me As Integer, ByVal V_vert As Integer, ByVal U_vert As Integer, ByVal Z As Double) As Double
        'V, U values - empirical (known)!
        'Z - height required
        'return the vertical shear information
        '------------------------------------------------------------------------------------------

        'Convert Z to KM
        Z = Z * 0.001
        Dim deltaV As Integer
        Dim deltaU As Integer

        ' Component differences between the two levels, passed to ConvertWindData with U first and
        ' V second as it expects.
        deltaV = V_me - V_vert
        deltaU = U_me - U_vert

        ' The difference vector goes through ConvertWindData, so its speed is rounded to a whole
        ' number and raised to 1 when zero; dividing by the same factor returns it to the
        ' components' unit.
        Dim windData As Array = ConvertWindData(deltaU, deltaV)
        Dim windSp As Double = windData(0) / 1.945522529#

        ' Gives speed difference per kilometre, e.g. deltaU = 3, deltaV = 4 and Z = 2000 give 10 /
        ' 1.9455 ≈ 5.14 over 2 km, about 2.57. A Z of 0 divides a Double by zero and returns
        ' infinity rather than throwing.
        Return System.Math.Abs(windSp / Z)
    End Function

    ''' <summary>
    ''' Linear interpolation fraction / n of the way from value1 to value2; / divides as Double and
    ''' Math.Round rounds half to even, e.g. 10 and 20 with fraction 1 and n 4 give 10 + Round(2.5)
    ''' = 12.
    ''' </summary>
    Public Shared Function InterpolateElement(ByVal value1 As Integer, ByVal value2 As Integer, ByVal fraction As Integer, ByVal n As Integer) As Integer
        Dim result As Integer
        result = value1 + System.Math.Round(fraction * (value2 - value1) / n)
        Return result
    End Function

End Class
End Namespace
