' Describes one block of the flat value buffer, named by an area, a level and an element. It
' computes the block's 1-based absolute position and its value offset from the same element table
' CustomFilesCalculator uses. Area, level and element must be set first, because offset and both
' position methods read them on every access and store nothing.
Namespace DMIFILES
Public Class DataUnit
    Private _element As CustomElements
    Private _level As Level_Name
    Private _levelParameters As ArrayList
    Private _area As GRID_Area
    Private _byteDataBuffer As Byte()
    Private _dataBuffer As ArrayList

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
    ''' <summary>
    ''' Get always rebuilds the list from the current level through GetLevelParameters.
    ''' </summary>
    Public Property levelParameters() As ArrayList
        Get
            Return CustomFilesCalculator.GetLevelParameters(level)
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

    ''' <summary>
    ''' Position 1 gives offset 0 and position 2 gives 3447, one unit's worth of values later.
    ''' </summary>
    Public ReadOnly Property offset() As Integer
        Get
            offset = CustomFilesCalculator.GRIDPointsNumber * (Me.FindAbsoluteUnitPosition - 1)
        End Get
    End Property

    ''' <summary>
    ''' The outer loop runs once per earlier area and adds a full area's unit count, then the
    ''' within-area index and 1 are added, e.g. area 2 with 30 units per area and index 4 gives 60 +
    ''' 4 + 1 = 65.
    ''' </summary>
    Public Function FindAbsoluteUnitPosition() As Integer
        Dim areaNumber As Integer
        Dim TotalUnitNumber As Integer
        Dim UnitsPerArea As Integer

        areaNumber = Me.Area

        'Below loops give total number of units for 1 area
        For TotalUnitNumber = 1 To areaNumber
            For levelNumber As Integer = 0 To CustomFilesCalculator.numberOflevels - 1
                UnitsPerArea += CustomFilesCalculator.GetLevelParameters(levelNumber).Count
            Next
        Next

        FindAbsoluteUnitPosition = UnitsPerArea + FindUnitPositionWithinOneAreaUnits() + 1
    End Function

    ''' <summary>
    ''' Zero-based index inside one area: the units of all earlier levels plus the element's index
    ''' in its own level, e.g. the third element of the second level after a three-element level
    ''' gives 3 + 2 = 5. The value 10 marks not found; that case shows a message and returns 999,
    ''' which FindAbsoluteUnitPosition adds like any index.
    ''' </summary>
    Public Function FindUnitPositionWithinOneAreaUnits() As Integer
        Dim unitPosition As Integer = 10
        Dim cntr As Integer
        Dim unitInTotal As Integer

        With Me
            'start
            For cntr = 0 To .level - 1
                unitInTotal += CustomFilesCalculator.GetLevelParameters(cntr).Count
            Next

            For i = 0 To .levelParameters.Count - 1
                If .element = .levelParameters.Item(i) Then
                    unitPosition = i
                End If
            Next

            If unitPosition = 10 Then
                MsgBox("Illegal parameter value for the level " & .level.ToString)
                Return 999
            Else
                unitInTotal = unitInTotal + unitPosition
            End If
        End With

        FindUnitPositionWithinOneAreaUnits = unitInTotal
    End Function


End Class
End Namespace
