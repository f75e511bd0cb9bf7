' Maps each grid area, level and weather element to a numbered data unit and to the record where
' that unit starts in a custom grid file. DataUnit holds one such triple and derives its 1-based
' absolute position from the lists GetLevelParameters returns, ordering units by area, then level
' value, then the element's index in its level's list; offset multiplies the preceding unit count
' by GRIDPointsNumber. CustomFilesCalculator also converts between flight levels and level names
' and totals units and sizes, and its enumerations walk units in that same order, so list indexes
' line up with positions.
Namespace DMIFILES
''' <summary>
''' Set Area, level and element before reading offset or calling the position functions; nothing is
''' cached, so each read recomputes from the current values.
''' </summary>
Public Class DataUnit
    '----------------------------------------Variables---------------------------------------------------------------------
    Private _element As CustomElements
    Private _level As Level_Name
    Private _levelParameters As ArrayList
    Private _area As GRID_Area
    Private _byteDataBuffer() As Byte
    Private _dataBuffer As ArrayList
    '---------------------------------------Various properties------------------------------------------------------------
    Public Property element() As CustomElements
        Get
            Return _element
        End Get
        Set(ByVal Value As CustomElements)
            _element = Value
        End Set
    End Property

    Public Property level() As Level_Name
        Get
            Return _level
        End Get
        Set(ByVal Value As Level_Name)
            _level = Value
        End Set
    End Property

    Public Property levelParameters() As ArrayList
        Get
            ' Rebuilt from the current level on every read, so it always follows level; a new
            ' ArrayList is returned each time, so changes made to it are not kept.
            levelParameters = CustomFilesCalculator.GetLevelParameters(Me.level)
        End Get
        Set(ByVal Value As ArrayList)
            _levelParameters = Value
        End Set
    End Property

    Public Property Area() As GRID_Area
        Get
            Return _area
        End Get
        Set(ByVal Value As GRID_Area)
            _area = Value
        End Set
    End Property

    Public ReadOnly Property offset() As Integer
        Get
            ' Each unit spans GRIDPointsNumber records, so the unit at absolute position p starts
            ' after p - 1 whole units: position 1 gives 0 and position 36 gives 35 * 3447 =
            ' 120645.
            Return CustomFilesCalculator.GRIDPointsNumber * (Me.FindAbsoluteUnitPosition - 1)
        End Get
    End Property
    '-------------------------------------------Finds the absolute position of the unit in general file----------------

    Public Function FindAbsoluteUnitPosition() As Integer

        Dim unitsAmountInPreviousAreas, absoluteUnitPosition As Integer

        ' An Area value of n adds n complete areas, each the sum of every level's parameter count;
        ' with the twelve lists in GetLevelParameters that is 10 * 3 + 3 + 2 = 35 units per area,
        ' provided Level_Name's values run from 0 upward.
        For areaCounter As Integer = 1 To Me.Area
            For counter As Integer = 0 To CustomFilesCalculator.numberOflevels - 1
                unitsAmountInPreviousAreas += CustomFilesCalculator.GetLevelParameters(counter).Count
            Next
        Next

        ' The +1 turns the zero-based position inside the area into a 1-based position in the
        ' file; the first unit of the first level in area 2 gives 2 * 35 + 0 + 1 = 71.
        absoluteUnitPosition = unitsAmountInPreviousAreas + Me.FindUnitPositionWithinOneAreaUnits + 1

        Return absoluteUnitPosition
    End Function
    '-------------------------------------------Finds the hierarchical unit number within a certain area-------------
    Public Function FindUnitPositionWithinOneAreaUnits() As Integer
        ' 10 serves only as a not-found marker; no shown parameter list holds more than three
        ' entries, so no real index can reach it.
        Const ElementsNotWithinTheLevel As Integer = 10
        Dim unitsAmountInPreviousLevels As Integer
        Dim position As Integer = ElementsNotWithinTheLevel

        With Me
            ' Every level with a smaller enum value comes earlier in the area, so their parameter
            ' counts are summed first; for a level of value 2 after two three-parameter levels
            ' this gives 6.
            For i As Integer = 0 To CInt(Me.level) - 1
                unitsAmountInPreviousLevels += CustomFilesCalculator.GetLevelParameters(i).Count
            Next

            ' The search does not stop at a match, so with duplicate entries the last one would
            ' win; the shown lists hold no duplicates.
            For i As Integer = 0 To Me.levelParameters.Count - 1
                If Me.element = Me.levelParameters(i) Then
                    position = i
                End If
            Next

            ' An element the level does not carry is logged through the error client and reported
            ' as 999 instead of throwing, and FindAbsoluteUnitPosition then adds that value like
            ' any other position.
            If position = ElementsNotWithinTheLevel Then
                CALVELIA.SELNOTIX.ErrorClient.SendError(CALVELIA.SELNOTIX.ErrorMediaType.Log, " GALVELOR - Grb2dmiConverter ", ControlChars.CrLf + " Illegal parameter or level in the source file " + "Parameter: " + Me.element.ToString + " Level: " + Me.level.ToString, "N/A")
                Return 999
            Else
                ' Continuing the earlier case, Temperature at index 2 gives 6 + 2 = 8, the
                ' zero-based position within the area.
                unitsAmountInPreviousLevels += position
            End If

        End With

        Return unitsAmountInPreviousLevels
    End Function
End Class


Public Class CustomFilesCalculator
    ''' <summary>
    ''' These counts come from the number of enum members, not from the largest value, so the loops
    ''' over 0 to count - 1 rely on members being numbered from 0 without gaps.
    ''' </summary>
    Public Shared numberOfAreas As Integer = [Enum].GetValues(GetType(GRID_Area)).Length
    Public Shared numberOflevels As Integer = [Enum].GetValues(GetType(Level_Name)).Length
    ''' <summary>
    ''' Reads two characters at index 5 of the name of the lowest-valued GRID_Area member as a
    ''' number; a name shorter than seven characters, or non-digits there, makes the class's shared
    ''' initialization throw.
    ''' </summary>
    Public Shared firstArea As Integer = CInt([Enum].GetValues(GetType(GRID_Area)).GetValue(0).ToString.Substring(5, 2))
    ''' <summary>
    ''' Records per data unit; offset, GetAreaBuffer and GetTotalBufferLength all scale by it, so
    ''' changing it moves every offset.
    ''' </summary>
    Public Shared GRIDPointsNumber As Integer = 3447

    'Return an array containing only parameters for the specified GRID_Level
    Public Shared Function GetLevelParameters(ByVal level As Level_Name) As ArrayList
        Dim parameters As ArrayList = New ArrayList
        Select Case level
            Case Level_Name.Mb_850
                parameters.Add(CustomElements.WindDirection)
                parameters.Add(CustomElements.WindSpeed)
                parameters.Add(CustomElements.Temperature)
            Case Level_Name.Mb_700
                parameters.Add(CustomElements.WindDirection)
                parameters.Add(CustomElements.WindSpeed)
                parameters.Add(CustomElements.Temperature)
            Case Level_Name.Mb_600
                parameters.Add(CustomElements.WindDirection)
                parameters.Add(CustomElements.WindSpeed)
                parameters.Add(CustomElements.Temperature)
            Case Level_Name.Mb_500
                parameters.Add(CustomElements.WindDirection)
                parameters.Add(CustomElements.WindSpeed)
                parameters.Add(CustomElements.Temperature)
            Case Level_Name.Mb_400
                parameters.Add(CustomElements.WindDirection)
                parameters.Add(CustomElements.WindSpeed)
                parameters.Add(CustomElements.Temperature)
            Case Level_Name.Mb_300
                parameters.Add(CustomElements.WindDirection)
                parameters.Add(CustomElements.WindSpeed)
                parameters.Add(CustomElements.Temperature)
            Case Level_Name.Mb_250
                parameters.Add(CustomElements.WindDirection)
                parameters.Add(CustomElements.WindSpeed)
                parameters.Add(CustomElements.Temperature)
            Case Level_Name.Mb_200
                parameters.Add(CustomElements.WindDirection)
                parameters.Add(CustomElements.WindSpeed)
                parameters.Add(CustomElements.Temperature)
            Case Level_Name.Mb_150
                parameters.Add(CustomElements.WindDirection)
                parameters.Add(CustomElements.WindSpeed)
                parameters.Add(CustomElements.Temperature)
            Case Level_Name.Mb_100
                parameters.Add(CustomElements.WindDirection)
                parameters.Add(CustomElements.WindSpeed)
                parameters.Add(CustomElements.Temperature)
            Case Level_Name.MaxWind
                parameters.Add(CustomElements.WindDirection)
                parameters.Add(CustomElements.WindSpeed)
                parameters.Add(CustomElements.FL_Height)
            Case Level_Name.Tropopause
                parameters.Add(CustomElements.FL_Height)
                parameters.Add(CustomElements.Temperature)
        End Select
        Return parameters
    End Function

    ''' <summary>
    ''' Maps the flight levels of the pressure levels, plus the codes 10 and 11 for Tropopause and
    ''' MaxWind, to level names; any other input reaches End Function and returns the zero value of
    ''' Level_Name. Callers in FcstPointWind first check IsStandardLevel or round with GetESADFL.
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

    ' loops through parameters in level and returns true if entering parameters are found
    ' from the level
    Public Shared Function ParametersAreLegal(ByVal level As Level_Name, ByVal parameter As CustomElements) As Boolean
        ' Linear search of the level's list; a level with no case gives an empty list and
        ' therefore False.
        Dim params As ArrayList = GetLevelParameters(level)
        Dim found As Boolean = False
        For i As Integer = 0 To params.Count - 1
            If parameter = params.Item(i) Then
                found = True
                Exit For
            End If
        Next

        Return found

    End Function
    '-------------------------------------Finds the appropriate FL for the specified Millibar level------------------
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

    '-------------------------------------Finds the appropriate Millibar level for the input FL ----------------------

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

    '------------------------------Determines the size of the Custom formatted file------------------------------------

    Public Shared Function GetTotalBufferLength() As Integer
        Dim elementsAndlevelsBuffer, totalBuffer As Integer
        Dim level As Level_Name
        Dim levelParameters As ArrayList
        Dim element As Elements

        ' The loop runs to numberOflevels inclusive; if that last value names no level,
        ' GetLevelParameters returns an empty list and the pass adds nothing.
        For i As Integer = 0 To numberOflevels
            level = i
            levelParameters = GetLevelParameters(level)
            For count As Integer = 0 To levelParameters.Count - 1
                element = levelParameters.Item(count)
                elementsAndlevelsBuffer = GRIDPointsNumber
                totalBuffer += elementsAndlevelsBuffer * CustomFilesCalculator.numberOfAreas
            Next
        Next
        Return totalBuffer
    End Function

    '-----------------------------------Determines Amount of data units in a custom format file---------------------
    Public Shared Function GetTotalUnitsAmount() As Integer
        Dim unitsForLevel, totalUnitsAmount As Integer

        For i As Integer = 0 To numberOflevels
            ' Same inclusive bound as GetTotalBufferLength; each level contributes its parameter
            ' count times numberOfAreas.
            unitsForLevel = GetUnitsAmountForTheLevel(i)
            totalUnitsAmount += unitsForLevel
        Next
        Return totalUnitsAmount
    End Function
    '-----------------------------------Determines number of data units present for a certain level-----------------
    Public Shared Function GetUnitsAmountForTheLevel(ByVal level As Level_Name) As Integer
        Return GetLevelParameters(level).Count * CustomFilesCalculator.numberOfAreas
    End Function
    '-------------------------------------------Returns a collection of Data Units-------------------------------------------
    Public Shared Function GetAllUnits() As ArrayList
        Dim units As New ArrayList
        Dim unit As DataUnit
        For i As Integer = 0 To CustomFilesCalculator.numberOfAreas - 1
            Dim area As GRID_Area = i
            For count As Integer = 0 To CustomFilesCalculator.numberOflevels - 1
                Dim level As Level_Name = count
                Dim levelparams As ArrayList = GetLevelParameters(level)
                For unitCount As Integer = 0 To levelparams.Count - 1
                    Dim calcElement As Elements = levelparams(unitCount)
                    unit = New DataUnit
                    unit.Area = area
                    unit.element = calcElement
                    unit.level = level
                    Dim getPositionOfUNit As Integer = unit.FindAbsoluteUnitPosition
                    Dim UnitDataOffset As Integer = unit.offset
                    units.Add(unit)
                Next
            Next
        Next

        Return units
    End Function
    '-------------------------------------------------Returns one selected Unit by its number---------
    Public Shared Function GetUnit(ByVal unitNumber As Integer) As DataUnit
        Dim allUnits As ArrayList = GetAllUnits()
        Return CType(allUnits.Item(unitNumber - 1), DataUnit)
    End Function

    '-----------------------------------------------------Returns a Hashtable containing units-Position-and-Offset Pair ---------
    Public Shared Function GetOffsetsForAllUnits() As Hashtable
        Dim units As Hashtable = New Hashtable
        For i As Integer = 0 To CustomFilesCalculator.numberOfAreas - 1

            Dim area As GRID_Area = i
            For count As Integer = 0 To CustomFilesCalculator.numberOflevels - 1
                Dim level As Level_Name = count
                Dim levelparams As ArrayList = GetLevelParameters(level)
                For unitCount As Integer = 0 To levelparams.Count - 1
                    Dim dataUnitPosition As Integer
                    Dim dataUnitOffSet As Integer
                    Dim calcElement As CustomElements = levelparams(unitCount)
                    Dim dt As New DataUnit
                    dt.Area = i
                    dt.element = calcElement
                    dt.level = level
                    dataUnitPosition = dt.FindAbsoluteUnitPosition
                    dataUnitOffSet = dt.offset
                    units.Add(dataUnitPosition, dataUnitOffSet)
                Next
            Next
        Next

        Return units
    End Function

    '----------------------------------------------------------Returns the amount of data for one Area Unit?---------
    Public Shared Function GetAreaBuffer() As Integer
        Dim areaBuffer As Integer
        For count As Integer = 0 To CustomFilesCalculator.numberOflevels - 1
            Dim level As Level_Name = count
            Dim params As ArrayList = GetLevelParameters(level)
            For paramsCount As Integer = 1 To params.Count
                areaBuffer += CustomFilesCalculator.GRIDPointsNumber
            Next
        Next
        Return areaBuffer

    End Function

    ''' <summary>
    ''' Sums one area buffer per lower area value, giving the record where that area's first unit
    ''' starts; area 2 gives 241290, matching offset for absolute position 71. GetAreaBuffer is
    ''' recomputed on each pass.
    ''' </summary>
    Public Shared Function GetAreaOffset(ByVal area As GRID_Area) As Integer
        Dim areaOffset As Integer
        For i As Integer = 0 To CInt(area) - 1
            areaOffset += GetAreaBuffer()
        Next
        Return areaOffset
    End Function
End Class
End Namespace
