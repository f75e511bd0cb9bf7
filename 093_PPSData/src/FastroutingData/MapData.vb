Imports PPSData.FastroutingData.StartData
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.MapItems
Imports PPSClasses_v_2_1.DataLists

Namespace FastroutingData

''' <summary>
''' 'This module contains general MapData functions.
''' </summary>
''' <remarks></remarks>
Public Class MapData
    ''' <summary>
    ''' All state here is Shared, so every map in the process uses one scale, and each SetScale
    ''' replaces it for all of them.
    ''' </summary>
    Public Shared ArrDepOutsideMap As Boolean = False
    Public Shared BLArrDepPosition As clsPosition
    Public Shared TRArrDepPosition As clsPosition
    Public Shared GCRouteCourse As Double
    Public Shared ToolTipPrecision As Integer = 5
    Public Shared AwyLabelFont As Font
    ''' <summary>
    ''' SetLatLonGrader overwrites this and LatGrader on every SetScale; 10 and 25 apply only before
    ''' the first call.
    ''' </summary>
    Public Shared LongGrader As Double = 10 'Gives the representation of 10 degrees of longitude as it relates to the width of the datagridview.
    Public Shared LatGrader As Double = 25 'Gives the representation of 25 degrees of latitude as it relates to the height of the datagridview.
    Public Shared MaxAwyAreaSize As Double = -1 'Holds the maximum area size of all awy displayed in a single datagridview. If the size changes due to zoom the awy's are reloaded
    Private Shared MapShape As clsMapShape
    Private Shared g As Graphics
    Private Shared pMapRegion As Region
    Private Shared pStartPos As clsPosition
    Private Shared pEndPos As clsPosition
    Private Shared pbottomLeftPoint As clsMapPoint
    ''' <summary>
    ''' Pixels reserved at the right edge and excluded from the drawable width.
    ''' </summary>
    Private Shared ToolbarWidth As Integer = 40
    Private Shared pBottomLeftPosition As clsPosition
    Private Shared ptopRightPoint As clsMapPoint
    Private Shared pTopRightPosition As clsPosition
    Private Shared pMapWidth As Integer
    Private Shared pMapHeight As Integer
    Private Shared pMapMidPos As clsPosition
    ''' <summary>
    ''' While True, GetBLTRPositions adds no latitude margin.
    ''' </summary>
    Public Shared ZoomInProgress As Boolean = False 'Set true when zoom is begin executed.
    ''' <summary>
    ''' The end points of one line, (X, Y) and (X2, Y2), in pixels; LinesCross takes two of these.
    ''' </summary>
    Private Structure CrossLine
        Dim X As Integer
        Dim Y As Integer
        Dim X2 As Integer
        Dim Y2 As Integer
        Public Sub New(ByVal X As Integer, ByVal Y As Integer, ByVal X2 As Integer, ByVal Y2 As Integer)
            Me.X = X
            Me.Y = Y
            Me.X2 = X2
            Me.Y2 = Y2
        End Sub
    End Structure


    'This class holds the normal information inclusive an awy Position attribute that holds the position of a flight trajectory point a segment in an airway. The information from Fastrouting class CrossPoint is used to set the position attribute, at this moment this is: 
    '(CrossMethod.GetValue(5),CrossMethod.GetValue(6)
    Public Class clsAirwaySegmentPoint
        Private pptid As String
        Private px As Integer
        Private py As Integer
        Private pDirection As Integer
        Private pDrawSegment As Boolean
        Private pOneway As String
        Private pCDRClosed As Integer
        Private pValid As Boolean
        Private pPosition As clsPosition
        Private _AwyId As String
        Private _RecordId As Integer

        Public Property AwyId() As String
            Get
                Return _AwyId
            End Get
            Set(ByVal value As String)
                _AwyId = value
            End Set
        End Property

        Public Property PtId() As String
            Get
                Return pptid
            End Get
            Set(ByVal value As String)
                pptid = value
            End Set
        End Property

        ''' <summary>
        ''' InsideMapArea sets this to False when the segment from this point to the next lies off
        ''' the map.
        ''' </summary>
        Public Property DrawSegment() As Boolean
            Get
                Return pDrawSegment
            End Get
            Set(ByVal value As Boolean)
                pDrawSegment = value
            End Set
        End Property

        Public Property Direction() As Integer
            Get
                Return pDirection
            End Get
            Set(ByVal value As Integer)
                pDirection = value
            End Set
        End Property

        Public Property OneWay() As String
            Get
                Return pOneway
            End Get
            Set(ByVal value As String)
                pOneway = value
            End Set
        End Property
        Public Property CDRClosed() As Integer
            Get
                Return pCDRClosed
            End Get
            Set(ByVal value As Integer)
                pCDRClosed = value
            End Set
        End Property
        Public Property Valid() As Boolean
            Get
                Return pValid
            End Get
            Set(ByVal value As Boolean)
                pValid = value
            End Set
        End Property

        Public Property Position() As clsPosition
            Get
                Return pPosition
            End Get
            Set(ByVal value As clsPosition)
                pPosition = value
            End Set
        End Property

        Public Property RecordId() As Integer
            Get
                Return _RecordId
            End Get
            Set(ByVal value As Integer)
                _RecordId = value
            End Set
        End Property

        Public Sub New(ByVal PtId As String, ByVal Position As clsPosition, ByVal Direction As Integer, ByVal DrawSegment As Boolean, ByVal Oneway As String, ByVal CDRClosed As Integer, ByVal Valid As Boolean, ByVal RecordId As Integer, ByVal AwyId As String)
            MyClass.PtId = PtId
            MyClass.Position = Position
            MyClass.Direction = Direction
            MyClass.DrawSegment = DrawSegment
            MyClass.OneWay = Oneway
            MyClass.CDRClosed = CDRClosed
            MyClass.Valid = Valid
            MyClass.RecordId = RecordId
            MyClass.AwyId = AwyId
        End Sub
    End Class

    Public Shared Sub SetScale(ByVal Position1 As clsPosition, ByVal Position2 As clsPosition, ByVal NoBuffer As Boolean)
        'Set Start- and EndPosition of the world to be represaneted by the datagridview.

        Try
            Dim PositionList As List(Of clsPosition)
            ' NoBuffer keeps the exact bounding corners of the two positions. Otherwise a margin
            ' is added and the corners are recomputed around the midpoint.
            If NoBuffer Then
                PositionList = GetStartEndPos(Position1, Position2, NoBuffer)
                pStartPos = PositionList(0)
                pEndPos = PositionList(1)
                SetScale(False)
            Else
                SetScale(Position1, Position2)
            End If
        Catch ex As Exception
            ' Every failure in this class is rethrown wrapped, with a fixed message and the cause
            ' as InnerException.
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    Public Shared Sub SetScale(ByVal Position1 As clsPosition, ByVal Position2 As clsPosition)
        'Set Start- and EndPosition of the world to be represaneted by the datagridview.

        Try
            Dim PositionList As List(Of clsPosition) = GetStartEndPos(Position1, Position2)
            pStartPos = PositionList(0)
            pEndPos = PositionList(1)
            SetScale()
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    Public Shared Sub SetScale()

        Try
            ' This reuses the stored start and end positions, so an overload taking positions must
            ' have run before.
            SetScale(True)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    Public Shared Sub SetScale(ByVal RecalcBLTRPositions As Boolean)
        'Set Start- and EndPosition of the world to be represaneted by the datagridview. This function has to be caled everytime the datagridview is zoomed.

        Try
            ' Order matters: the pixel corners must exist before the region is built, and
            ' SetLatLonGrader must run before SetItemSizeAndPrecision, which reads LatGrader.
            SetPoints()
            Dim PositionList As List(Of clsPosition)
            ' With False, the stored start and end positions become the corners exactly, with no
            ' margin and no aspect correction.
            If RecalcBLTRPositions Then
                PositionList = GetBLTRPositions(pStartPos, pEndPos)
            Else
                PositionList = New List(Of clsPosition)
                PositionList.Add(pStartPos)
                PositionList.Add(pEndPos)
            End If
            BottomLeftPosition = PositionList(0)
            TopRightPosition = PositionList(1)
            SetLatLonGrader(PositionList(0), PositionList(1))
            SetMaxAreaSize(BottomLeftPosition, TopRightPosition)
            SetItemSizeAndPrecision()
            clsWorldShape.Initialize(BottomLeftPosition, TopRightPosition)
            SetMapShape()
            SetMapRegion()
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    Private Shared Sub SetMapShape()

        Try
            ' Corners are added bottom-left, top-left, top-right, bottom-right; clsPosition takes
            ' latitude first.
            MapShape = New clsMapShape
            MapShape.Positions.Add(BottomLeftPosition)
            MapShape.Positions.Add(New clsPosition(TopRightPosition.Latitude, BottomLeftPosition.Longitude))
            MapShape.Positions.Add(TopRightPosition)
            MapShape.Positions.Add(New clsPosition(BottomLeftPosition.Latitude, TopRightPosition.Longitude))
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    Private Shared Sub SetMapRegion()
        Dim MapPoint As clsMapPoint
        Dim PointArray(3) As Point
        Dim TypeArray(3) As Byte
        Try
            ' The Region uses only the pixel corners: x from 5 to MapWidth - ToolbarWidth and y
            ' from 0 to MapHeight. The positions set on each MapPoint do not affect it.
            MapPoint = New clsMapPoint(BottomLeftPoint.x, BottomLeftPoint.y)
            MapPoint.Position = BottomLeftPosition
            PointArray(0) = New Point(MapPoint.x, MapPoint.y)
            TypeArray(0) = CByte(1)
            MapPoint = New clsMapPoint(TopRightPoint.x, BottomLeftPoint.y)
            MapPoint.Position = New clsPosition(TopRightPosition.Latitude, BottomLeftPosition.Longitude)
            PointArray(1) = New Point(MapPoint.x, MapPoint.y)
            TypeArray(1) = CByte(1)
            MapPoint = New clsMapPoint(TopRightPoint.x, TopRightPoint.y)
            MapPoint.Position = TopRightPosition
            PointArray(2) = New Point(MapPoint.x, MapPoint.y)
            TypeArray(2) = CByte(1)
            MapPoint = New clsMapPoint(BottomLeftPoint.x, TopRightPoint.y)
            MapPoint.Position = New clsPosition(BottomLeftPosition.Latitude, TopRightPosition.Longitude)
            PointArray(3) = New Point(MapPoint.x, MapPoint.y)
            TypeArray(3) = CByte(1)
            ' Type 1 marks every point as a line point, so the path is the closed outline of the
            ' four corners.
            Dim OldMapRegion As Region = MapRegion
            Using MapPath As New System.Drawing.Drawing2D.GraphicsPath(PointArray, TypeArray)
                MapRegion = New Region(MapPath)
            End Using
            If OldMapRegion IsNot Nothing Then OldMapRegion.Dispose()
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try

    End Sub

    Public Shared Function GetStartEndPos(ByVal Pos1 As clsPosition, ByVal Pos2 As clsPosition) As List(Of clsPosition)
        'Determine the boundaries of the datagridview that allow for abitrary positions. This is done by substracting/adding x degrees from/to the boundary.

        Try
            Return GetStartEndPos(Pos1, Pos2, False)
        Catch ex As Exception
            Throw New Exception("PPSData - clsSQLData", ex)
        End Try
    End Function

    Public Shared Function GetStartEndPos(ByVal Pos1 As clsPosition, ByVal Pos2 As clsPosition, ByVal NoBuffer As Boolean) As List(Of clsPosition)
        'Determine the boundaries of the datagridview that allow for abitrary positions. This is done by substracting/adding x degrees from/to the boundary.

        Dim TotalLongitude As Integer
        Dim PositionList As List(Of clsPosition) = New List(Of clsPosition)
        Dim Start As clsPosition
        Dim Finish As clsPosition
        Dim Grader As Integer
        ' This local LatGrader hides the Shared field of the same name, so the span computed below
        ' never changes the map's LatGrader.
        Dim LatGrader As Single

        Try

            ' Near-coincident positions (GCDistanceTo under 1) are opened up to points 100 west
            ' and 100 east of Pos1, so the map never has a zero width.
            If Pos1.GCDistanceTo(Pos2) < 1 Then
                Start = Pos1.DistanceCourse(100, 270)
                Finish = Pos1.DistanceCourse(100, 90)
            Else
                If Pos1.Longitude < Pos2.Longitude Then ' 0 - 180 or -180 - 0
                    If Pos2.Longitude - Pos1.Longitude < 180 Then
                        If Pos1.Latitude < Pos2.Latitude Then
                            ' Start always takes the lower latitude and Finish the higher one;
                            ' only the choice of longitude differs between branches.
                            Start = New clsPosition(Pos1.Latitude, Pos1.Longitude)
                            Finish = New clsPosition(Pos2.Latitude, Pos2.Longitude)
                        Else
                            Start = New clsPosition(Pos2.Latitude, Pos1.Longitude)
                            Finish = New clsPosition(Pos1.Latitude, Pos2.Longitude)
                        End If
                    Else
                        ' The points are 180 degrees or more apart and both lie beyond 70 degrees,
                        ' so the span runs across the 180 meridian. Start takes the eastern
                        ' longitude and Finish the western one. For example, Pos1 -170 and Pos2
                        ' 170 give Start 170 and Finish -170, so Start.Longitude greater than
                        ' Finish.Longitude marks such a span.
                        If Pos1.Longitude < -70 And Pos2.Longitude > 70 Then '-70 - -180  or 70 - 180
                            If Pos1.Latitude < Pos2.Latitude Then
                                Start = New clsPosition(Pos1.Latitude, Pos2.Longitude)
                                Finish = New clsPosition(Pos2.Latitude, Pos1.Longitude)
                            Else
                                Start = New clsPosition(Pos2.Latitude, Pos2.Longitude)
                                Finish = New clsPosition(Pos1.Latitude, Pos1.Longitude)
                            End If
                        Else
                            If Pos1.Longitude < 0 And Pos1.Longitude > -90 And Pos2.Longitude > 0 And Pos2.Longitude < 90 Then ' -90 - 0 -  0 - 90
                                If Pos1.Latitude < Pos2.Latitude Then
                                    Start = New clsPosition(Pos1.Latitude, Pos1.Longitude)
                                    Finish = New clsPosition(Pos2.Latitude, Pos2.Longitude)
                                Else
                                    Start = New clsPosition(Pos2.Latitude, Pos1.Longitude)
                                    Finish = New clsPosition(Pos1.Latitude, Pos2.Longitude)
                                End If
                            Else
                                If Pos1.Longitude < 0 And Pos1.Longitude > -90 Then
                                    If Pos1.Latitude < Pos2.Latitude Then
                                        If Pos1.Longitude < 0 And Pos2.Longitude < 0 Then 'both 0 -90
                                            Start = New clsPosition(Pos1.Latitude, Pos1.Longitude)
                                            Finish = New clsPosition(Pos2.Latitude, Pos2.Longitude)
                                        Else
                                            Start = New clsPosition(Pos1.Latitude, Pos2.Longitude)
                                            Finish = New clsPosition(Pos2.Latitude, Pos1.Longitude)
                                        End If
                                    Else
                                        If Pos1.Longitude < 0 And Pos2.Longitude < 0 Then 'both 0 -90
                                            Start = New clsPosition(Pos2.Latitude, Pos1.Longitude)
                                            Finish = New clsPosition(Pos1.Latitude, Pos2.Longitude)
                                        Else
                                            Start = New clsPosition(Pos2.Latitude, Pos2.Longitude)
                                            Finish = New clsPosition(Pos1.Latitude, Pos1.Longitude)
                                        End If
                                    End If
                                Else
                                    If Pos1.Latitude < Pos2.Latitude Then
                                        Start = New clsPosition(Pos1.Latitude, Pos1.Longitude)
                                        Finish = New clsPosition(Pos2.Latitude, Pos2.Longitude)
                                    Else
                                        Start = New clsPosition(Pos2.Latitude, Pos1.Longitude)
                                        Finish = New clsPosition(Pos1.Latitude, Pos2.Longitude)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    If Pos2.Longitude < 0 And Pos1.Longitude > 0 Then
                        ' This is the eastward gap across the 180 meridian. For example, Pos1 170
                        ' and Pos2 -175 give 10 + 5 = 15, so Start keeps 170 and Finish keeps
                        ' -175.
                        If 180 - Pos1.Longitude + (180 - Math.Abs(Pos2.Longitude)) < 180 Then ' pos1 is terminator
                            If Pos1.Latitude < Pos2.Latitude Then
                                Start = New clsPosition(Pos1.Latitude, Pos1.Longitude)
                                Finish = New clsPosition(Pos2.Latitude, Pos2.Longitude)
                            Else
                                Start = New clsPosition(Pos2.Latitude, Pos1.Longitude)
                                Finish = New clsPosition(Pos1.Latitude, Pos2.Longitude)
                            End If
                        Else
                            If Pos2.Longitude < -70 And Pos1.Longitude > 70 Then
                                If Pos1.Latitude < Pos2.Latitude Then
                                    Start = New clsPosition(Pos1.Latitude, Pos1.Longitude)
                                    Finish = New clsPosition(Pos2.Latitude, Pos2.Longitude)
                                Else
                                    Start = New clsPosition(Pos2.Latitude, Pos1.Longitude)
                                    Finish = New clsPosition(Pos1.Latitude, Pos2.Longitude)
                                End If
                            Else
                                If Pos2.Longitude < 0 And Pos2.Longitude > -90 And Pos1.Longitude > 0 And Pos1.Longitude < 90 Then
                                    If Pos1.Latitude < Pos2.Latitude Then
                                        Start = New clsPosition(Pos1.Latitude, Pos2.Longitude)
                                        Finish = New clsPosition(Pos2.Latitude, Pos1.Longitude)
                                    Else
                                        Start = New clsPosition(Pos2.Latitude, Pos2.Longitude)
                                        Finish = New clsPosition(Pos1.Latitude, Pos1.Longitude)
                                    End If
                                Else
                                    If Pos2.Longitude < 0 And Pos2.Longitude > -90 Then
                                        If Pos1.Latitude < Pos2.Latitude Then
                                            Start = New clsPosition(Pos1.Latitude, Pos2.Longitude)
                                            Finish = New clsPosition(Pos2.Latitude, Pos1.Longitude)
                                        Else
                                            Start = New clsPosition(Pos2.Latitude, Pos2.Longitude)
                                            Finish = New clsPosition(Pos1.Latitude, Pos1.Longitude)
                                        End If
                                    Else
                                        If Pos1.Latitude < Pos2.Latitude Then
                                            Start = New clsPosition(Pos1.Latitude, Pos2.Longitude)
                                            Finish = New clsPosition(Pos2.Latitude, Pos1.Longitude)
                                        Else
                                            Start = New clsPosition(Pos2.Latitude, Pos2.Longitude)
                                            Finish = New clsPosition(Pos1.Latitude, Pos1.Longitude)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        If Pos2.Longitude < 0 And Pos1.Longitude < 0 Then
                            If Math.Abs(Pos2.Longitude) - Math.Abs(Pos1.Longitude) < 180 Then
                                If Pos1.Latitude < Pos2.Latitude Then
                                    ' Both points are west of 0 and Pos2 is the more western, so
                                    ' Start takes Pos2's longitude.
                                    Start = New clsPosition(Pos1.Latitude, Pos2.Longitude)
                                    Finish = New clsPosition(Pos2.Latitude, Pos1.Longitude)
                                Else
                                    Start = New clsPosition(Pos2.Latitude, Pos2.Longitude)
                                    Finish = New clsPosition(Pos1.Latitude, Pos1.Longitude)
                                End If
                            Else
                                If Pos2.Longitude < -70 And Pos1.Longitude > 70 Then
                                    If Pos1.Latitude < Pos2.Latitude Then
                                        Start = New clsPosition(Pos1.Latitude, Pos1.Longitude)
                                        Finish = New clsPosition(Pos2.Latitude, Pos2.Longitude)
                                    Else
                                        Start = New clsPosition(Pos2.Latitude, Pos1.Longitude)
                                        Finish = New clsPosition(Pos1.Latitude, Pos2.Longitude)
                                    End If
                                Else
                                    If Pos2.Longitude < 0 And Pos2.Longitude > -90 And Pos1.Longitude > 0 And Pos1.Longitude < 90 Then
                                        If Pos1.Latitude < Pos2.Latitude Then
                                            Start = New clsPosition(Pos1.Latitude, Pos2.Longitude)
                                            Finish = New clsPosition(Pos2.Latitude, Pos1.Longitude)
                                        Else
                                            Start = New clsPosition(Pos2.Latitude, Pos2.Longitude)
                                            Finish = New clsPosition(Pos1.Latitude, Pos1.Longitude)
                                        End If
                                    Else
                                        If Pos2.Longitude < 0 And Pos2.Longitude > -90 Then
                                            If Pos1.Latitude < Pos2.Latitude Then
                                                Start = New clsPosition(Pos1.Latitude, Pos2.Longitude)
                                                Finish = New clsPosition(Pos2.Latitude, Pos1.Longitude)
                                            Else
                                                Start = New clsPosition(Pos2.Latitude, Pos2.Longitude)
                                                Finish = New clsPosition(Pos1.Latitude, Pos1.Longitude)
                                            End If
                                        Else
                                            If Pos1.Latitude < Pos2.Latitude Then
                                                Start = New clsPosition(Pos1.Latitude, Pos2.Longitude)
                                                Finish = New clsPosition(Pos2.Latitude, Pos1.Longitude)
                                            Else
                                                Start = New clsPosition(Pos2.Latitude, Pos2.Longitude)
                                                Finish = New clsPosition(Pos1.Latitude, Pos1.Longitude)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            If Pos1.Longitude - Pos2.Longitude < 180 Then
                                If Pos1.Latitude < Pos2.Latitude Then
                                    Start = New clsPosition(Pos1.Latitude, Pos2.Longitude)
                                    Finish = New clsPosition(Pos2.Latitude, Pos1.Longitude)
                                Else
                                    Start = New clsPosition(Pos2.Latitude, Pos2.Longitude)
                                    Finish = New clsPosition(Pos1.Latitude, Pos1.Longitude)
                                End If
                            Else
                                If Pos2.Longitude < -70 And Pos1.Longitude > 70 Then
                                    If Pos1.Latitude < Pos2.Latitude Then
                                        Start = New clsPosition(Pos1.Latitude, Pos1.Longitude)
                                        Finish = New clsPosition(Pos2.Latitude, Pos2.Longitude)
                                    Else
                                        Start = New clsPosition(Pos2.Latitude, Pos1.Longitude)
                                        Finish = New clsPosition(Pos1.Latitude, Pos2.Longitude)
                                    End If
                                Else
                                    If Pos2.Longitude < 0 And Pos2.Longitude > -90 And Pos1.Longitude > 0 And Pos1.Longitude < 90 Then
                                        If Pos1.Latitude < Pos2.Latitude Then
                                            Start = New clsPosition(Pos1.Latitude, Pos2.Longitude)
                                            Finish = New clsPosition(Pos2.Latitude, Pos1.Longitude)
                                        Else
                                            Start = New clsPosition(Pos2.Latitude, Pos2.Longitude)
                                            Finish = New clsPosition(Pos1.Latitude, Pos1.Longitude)
                                        End If
                                    Else
                                        If Pos2.Longitude < 0 And Pos2.Longitude > -90 Then
                                            If Pos1.Latitude < Pos2.Latitude Then
                                                Start = New clsPosition(Pos1.Latitude, Pos2.Longitude)
                                                Finish = New clsPosition(Pos2.Latitude, Pos1.Longitude)
                                            Else
                                                Start = New clsPosition(Pos2.Latitude, Pos2.Longitude)
                                                Finish = New clsPosition(Pos1.Latitude, Pos1.Longitude)
                                            End If

                                        Else
                                            If Pos1.Latitude < Pos2.Latitude Then
                                                Start = New clsPosition(Pos1.Latitude, Pos2.Longitude)
                                                Finish = New clsPosition(Pos2.Latitude, Pos1.Longitude)
                                            Else
                                                Start = New clsPosition(Pos2.Latitude, Pos2.Longitude)
                                                Finish = New clsPosition(Pos1.Latitude, Pos1.Longitude)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            If Not NoBuffer Then
                'Add (latitude and longitude) or subtract(longitude only) x Grader to or from the boundaries.
                LatGrader = Finish.Latitude - Start.Latitude
                ' The margin grows with the latitude span and is split equally between both sides.
                ' For example, a span of 12 degrees gives Grader 6, so Start moves 3 degrees south
                ' and west and Finish moves 3 degrees north and east.
                If LatGrader < 3 Then
                    Grader = 1
                Else
                    If LatGrader < 5 Then
                        Grader = 2
                    Else
                        If LatGrader < 10 Then
                            Grader = 4
                        Else
                            If LatGrader < 15 Then
                                Grader = 6
                            Else
                                If LatGrader < 20 Then
                                    Grader = 8
                                Else
                                    If LatGrader < 100 Then
                                        Grader = 10
                                    Else
                                        Grader = 30
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                ' Except in the near-coincident case, Start and Finish are new objects, so the
                ' margin does not move Pos1 or Pos2. CSng stores the result at single precision.
                Start.Latitude = CSng(Start.Latitude - Grader / 2) 'subtract the given Grader from the RecArrDepPos.
                Start.Longitude = CSng(Start.Longitude - Grader / 2) 'subtract the given Grader from the RecArrDepPos.
                Finish.Latitude = CSng(Finish.Latitude + Grader / 2) 'add the given Grader from the RecArrDepPos.
                Finish.Longitude = CSng(Finish.Longitude + Grader / 2) 'add the given Grader from the RecArrDepPos.
            End If
            PositionList.Add(Start)
            PositionList.Add(Finish)
            GetStartEndPos = PositionList
        Catch ex As Exception
            Throw New Exception("PPSData - clsSQLData", ex)
        End Try
    End Function

    Public Shared Function GetBLTRPositions(ByVal StartPos As clsPosition, ByVal EndPos As clsPosition) As List(Of clsPosition)
        Dim LatDiff As Single
        Dim DiffLong As Single
        Dim DiffLat As Single
        Dim DiffMaxLat As Single
        Dim DiffMaxLong As Single
        Dim PositionList As List(Of clsPosition) = New List(Of clsPosition)
        Dim BottomLeft As clsPosition
        Dim TopRight As clsPosition

        Try
            If Not (StartPos Is Nothing Or EndPos Is Nothing) Then
                LatDiff = EndPos.Latitude - StartPos.Latitude
                MapMidPos = FindMidPos(StartPos, EndPos, DiffMaxLong)
                ' A full pole-to-pole span gets no margin.
                If LatDiff = 180 Then
                    DiffMaxLat = 180
                Else
                    ' While zooming, the requested span is used exactly, with no margin, so the
                    ' zoom box is not enlarged.
                    If ZoomInProgress Then
                        DiffMaxLat = LatDiff
                    Else
                        ' Delta is added to the whole span, which is later halved around the
                        ' midpoint, so each side gains Delta / 2. For example, LatDiff 30 gives
                        ' 33, and LatDiff 6 gives 0.6, raised to 1, so the total is 7.
                        Dim Delta As Double = LatDiff * 0.1 ' 10% of latdiff
                        If Delta < 1 Then ' at least 1 grader on each side
                            Delta = 1
                        End If
                        DiffMaxLat = LatDiff + Delta
                    End If

                End If
            End If

            ' DiffLat holds a longitude span, widened by 1/cos(mid latitude) so the map keeps its
            ' proportions away from the equator. For example, DiffMaxLat 20 at mid latitude 60
            ' gives cos 0.5 and DiffLat 40.
            DiffLat = DiffMaxLat / Cosinus(MapMidPos.Latitude)
            ' When the route's own longitude span is wider, the latitude span is rebuilt from it
            ' so that DiffLat becomes DiffMaxLong + 2, one degree beyond each end. For example,
            ' DiffMaxLong 50 gives DiffLat 52.
            If DiffMaxLong > DiffLat Then
                ' Crossing Horizon so adjust DiffMaxLat to maximum Horizontal extatent.
                DiffMaxLat = Cosinus(MapMidPos.Latitude) * (DiffMaxLong + 2)
                DiffLat = DiffMaxLat / Cosinus(MapMidPos.Latitude)
                ' The parentheses make VB pass DiffLat by value, so FindMidPos cannot overwrite
                ' the widened span through its ByRef parameter. Only MapMidPos is refreshed.
                MapMidPos = FindMidPos(StartPos, EndPos, (DiffLat))
            End If

            'Set both bottom datapoint and topright datapoint with relation to the DiffMaxLat and DiffLat
            If StartPos.Longitude < 0 And EndPos.Longitude > 0 Then 'Scenario where the Latitude can cross the 90 lat
                ' The bottom edge is clamped to -90 only in this branch.
                If (MapMidPos.Latitude - DiffMaxLat / 2) < -90 Then
                    BottomLeft = New clsPosition(-90, MapMidPos.Longitude - DiffLat / 2)
                Else
                    BottomLeft = New clsPosition(MapMidPos.Latitude - DiffMaxLat / 2, MapMidPos.Longitude - DiffLat / 2)
                End If
            Else
                If MapMidPos.Longitude > 0 Then
                    BottomLeft = New clsPosition(MapMidPos.Latitude - DiffMaxLat / 2, MapMidPos.Longitude - DiffLat / 2)
                Else
                    ' For a midpoint at or west of 0 the left edge is expressed on the
                    ' east-positive side. For example, midpoint -170 and DiffLat 40 give 180 - (20
                    ' - 10) = 170, with the right edge at -150.
                    BottomLeft = New clsPosition(MapMidPos.Latitude - DiffMaxLat / 2, 180 - (DiffLat / 2 - (180 + MapMidPos.Longitude)))
                End If
            End If
            ' The top edge is clamped at 90; the longitude span is not reduced to match.
            If MapMidPos.Latitude + DiffMaxLat / 2 > 90 Then
                TopRight = New clsPosition(90, MapMidPos.Longitude + DiffLat / 2)
            Else
                TopRight = New clsPosition(MapMidPos.Latitude + DiffMaxLat / 2, MapMidPos.Longitude + DiffLat / 2)
            End If
            PositionList.Add(BottomLeft)
            PositionList.Add(TopRight)
            GetBLTRPositions = PositionList
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function


    Public Shared Function GetADEPLabelOffSetPoint() As Point
        Dim Offset As Point

        Try
            'Returns an offset for the ADEP label based on its course of the flightplan route. Returned offset is used to set the location of the ADEP label. For example, this offset makes sure the adep label does not overlap/cut the waypoint circle.
            Select Case GCRouteCourse
                ' VB takes the first matching Case, so exactly 90, 180 or 270 uses the lower band.
                ' A course outside 0 to 360 matches no band and returns Point(0, 0).
                Case 0 To 90
                    Offset = New Point(-20, 20)
                Case 90 To 180
                    Offset = New Point(-20, -20)
                Case 180 To 270
                    Offset = New Point(10, -10)
                Case 270 To 360
                    Offset = New Point(10, 10)
            End Select
            GetADEPLabelOffSetPoint = Offset
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    Public Shared Function GetDESTLabelOffSetPoint() As Point
        Dim Offset As Point

        Try
            'Returns an offset for the DEST label based on its course of the flightplan route. Returned offset is used to set the location of the DEST label. For example, this offset makes sure the dest label does not overlap/cut the waypoint circle.
            Select Case GCRouteCourse
                Case 0 To 90
                    Offset = New Point(10, -10)
                Case 90 To 180
                    Offset = New Point(10, 10)
                Case 180 To 270
                    Offset = New Point(-10, 20)
                Case 270 To 360
                    Offset = New Point(-20, -20)
            End Select
            GetDESTLabelOffSetPoint = Offset
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    Public Shared Function GetALTLabelOffSetPoint() As Point
        Dim Offset As Point
        Dim Course As Double

        Try
            'Returns an offset for the ALT1 label based on its course of from the dest as well as the flightplan route. Returned offset is used to set the location of the ALT1 label. For example, this offset makes sure the alt1 label does not overlap/cut the waypoint circle.
            If ALT1 Is Nothing Or DEST Is Nothing Then Return New Point(0, 0)
            ' With DEST or ALT1 missing, the method has already returned (0, 0). Otherwise the
            ' course runs from the destination to the alternate.
            Course = DEST.Position.CourseTo(ALT1.Position)
            Select Case Course
                Case 0 To 90
                    Offset = New Point(10, -10)
                Case 90 To 180
                    Offset = New Point(10, 10)
                Case 180 To 270
                    Offset = New Point(-10, 20)
                Case 270 To 360
                    Offset = New Point(-20, -20)
            End Select
            GetALTLabelOffSetPoint = Offset
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    Public Shared Function MapShapeCrossingDateLine(ByVal MapShape As clsMapShape) As Boolean
        Dim CrossingDateLine As Boolean = False
        Dim FoundOnRight As Boolean = False
        Dim FoundOnLeft As Boolean = False

        Try
            ' The result is True only when one position is west of -110 and another east of 110.
            ' For example, 170 and -170 give True, while -100 and 100 give False. An empty shape
            ' gives False.
            For i = 0 To MapShape.Positions.Count - 1
                If MapShape.Positions(i).Longitude < -110 Then
                    FoundOnLeft = True
                ElseIf MapShape.Positions(i).Longitude > 110 Then
                    FoundOnRight = True
                End If
                If FoundOnLeft And FoundOnRight Then
                    CrossingDateLine = True
                    Exit For
                End If
            Next
            MapShapeCrossingDateLine = CrossingDateLine
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function


    Public Shared Function InsideMapArea(ByVal Position As clsPosition) As Boolean
        Dim MapPoint As clsMapPoint

        Try
            MapPoint = NewMapPoint(Position)
            ' This is a pixel test against the Region built by SetScale, so SetScale must have run
            ' first.
            If MapRegion.IsVisible(MapPoint.x, MapPoint.y) Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ' The original exception is rethrown as a plain Exception whose message is its full
            ' text; the original type is not kept.
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Shared Function InsideMapArea(ByVal Shape As clsMapShape) As Boolean
        Try
            ' A copy of the shape's list is passed; the list overload inserts points when it
            ' receives exactly two positions.
            Return InsideMapArea(New List(Of clsPosition)(Shape.Positions))
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Public Shared Sub InsideMapArea(ByRef AirwaySegmentPoints As List(Of clsAirwaySegmentPoint))
        'Check to see if segment(consists of positin a and b) is part of the displayed datagridview.
        'If this is not the case the drawsegment attribute of the clsSegmentPoint is set to false

        Try
            Dim PrevPos As clsPosition
            Dim Pos As clsPosition
            For i = 0 To AirwaySegmentPoints.Count - 1
                Pos = AirwaySegmentPoints(i).Position
                ' A new two-element list is passed each time because the list overload inserts
                ' points into the list it receives. A null position is skipped and also skips the
                ' pair that follows it.
                If Not PrevPos Is Nothing AndAlso Not Pos Is Nothing Then
                    'GC path vs MapShape test
                    If Not InsideMapArea(New List(Of clsPosition) From {PrevPos, Pos}) Then
                        'GC path not in the MapShape.
                        If i > 0 Then 'Removed blanking out of the first position, and it's part of the segment.
                            ' The flag for the segment from point i-1 to point i is stored on
                            ' point i-1. The last point's flag is never touched here, and no flag
                            ' is set back to True.
                            AirwaySegmentPoints(i - 1).DrawSegment = False
                        End If

                    End If
                End If
                PrevPos = Pos
            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    Public Shared Function InsideMapArea(ByVal PositionList As List(Of clsPosition)) As Boolean
        Dim PosMapRegion As Region
        Dim MapPoint As clsMapPoint
        Dim DlonH As Integer
        Dim LocList As List(Of clsPosition)
        Dim FirstPass As Boolean = True

        Try
            ' An empty list counts as outside, and a single position is tested as a point.
            If PositionList.Count < 1 Then Return False
            If PositionList.Count = 1 Then Return InsideMapArea(PositionList(0))

            'Ensure short segment vs MapShape test is accurate.
            LocList = PositionList
            ' LocList is the caller's list itself, so the inserted points remain in it and also
            ' feed GetRegion below.
            Do While True ' Problem is LocList.Count must be 2 when coming back in!
                ' Verify LocList.Count is never 1 in tis loop!
                ' Problem is LocList grows with elements so this is a loop!
                For Each Pos In LocList
                    If clsWorldShape.WorldDatum = 1 Then
                        ' With datum 1 and a left edge east of 15, any position whose longitude,
                        ' shifted +360 when at or below 0, is under 15 makes the whole list report
                        ' False. For example, 10 returns False, while -20 becomes 340 and
                        ' continues.
                        If BottomLeftPosition.Longitude > 15 Then 'isTriad
                            'Avoid limited areas like KDULEV/NINER-area etc.
                            ' We always test position vs MapShape to correct this.
                            DlonH = CInt(Pos.Longitude)
                            If Pos.Longitude <= 0 Then DlonH += 360
                            If DlonH < 15 Then Return False
                        End If
                    End If

                    MapPoint = NewMapPoint(Pos)
                    If MapRegion.IsVisible(MapPoint.x, MapPoint.y) Then Return True
                Next

                ' Only two-point lists are densified. Any other count falls through to the reverse
                ' test that checks whether a map corner lies inside the positions' shape.
                If LocList.Count <> 2 Then Exit Do ' Exit this loop unless 2 and true later on.
                ' A segment of 5 or less is tested twice and then leaves through Exit Try, so the
                ' function returns False without the corner test.
                If FirstPass Then ' Executed allways because PositionList consists of 2 positions from here.
                    'All positions outside MapRegion, use GC distance to detect track is crossing vis-a-vis MapShape. 
                    'Ensure this check will not trusted if few GC segments cross a datagridview
                    Dim PrevPos As clsPosition = LocList(0)
                    ' When no vertex is on the map, a segment longer than 5 gets an inserted point
                    ' every 5 along its great circle, each placed on the course toward the last
                    ' position. For example, a length of 23 adds 4 points. The list then has more
                    ' than 2 entries and leaves the loop after one more pass.
                    Dim DistanceInKm As Double = PrevPos.GCDistanceTo(LocList(1))
                    If DistanceInKm > 5.0 Then ' Only long enough distances are tested.
                        ' Add a position every five(5) km on the GC path.
                        ' Insert based on course to the last planned position with a 5 km buffer to ensure the MapRegion is hit.
                        For i = 5 To CInt(DistanceInKm) Step 5
                            PrevPos = PrevPos.DistanceCourse(5.0, PrevPos.CourseTo(LocList.Item(LocList.Count - 1)))
                            LocList.Insert(LocList.Count - 1, PrevPos)
                        Next
                    End If
                    FirstPass = False ' Loop at most one more time!
                Else
                    'not crossing. Filed Datagridview between both datapositions.
                    Exit Try
                End If
            Loop
            ' This catches a map lying wholly inside a large shape. Reaching the end with no
            ' corner inside returns False, which is the function's default value.
            PosMapRegion = GetRegion(PositionList)
            Try
                For Each Pos In MapShape.Positions
                    MapPoint = NewMapPoint(Pos)
                    If PosMapRegion.IsVisible(MapPoint.x, MapPoint.y) Then Return True
                Next
            Finally
                PosMapRegion.Dispose()
            End Try

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Private Shared Sub SetMaxAreaSize(ByVal BottomLeftPosition As clsPosition, ByVal TopRightPosition As clsPosition)
        'When the aera size of awy displayed in the datagridview is changed due to zoom, the awy are reloaded.

        Try
            Dim GC As Double
            GC = BottomLeftPosition.GCDistanceTo(TopRightPosition)
            ' -1 means no airway span has been recorded yet. The list is cleared only when the
            ' visible diagonal grows, so zooming in keeps loaded airways. For example, 2000 then
            ' 3000 clears the list, and 1500 afterwards does not.
            If MaxAwyAreaSize = -1 Then
                DataLists.AWYList.Clear()
                MaxAwyAreaSize = GC
            Else

                If GC > MaxAwyAreaSize Then
                    DataLists.AWYList.Clear()
                    MaxAwyAreaSize = GC

                End If
            End If

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    Private Shared Sub SetLatLonGrader(ByVal BLPosition As clsPosition, ByVal TRposition As clsPosition)
        'Set the LonGrader and LatGrader based on the differences in longitude and gaps between the bottomleft and topright position. 

        Try
            Dim DiffLongit As Single
            Dim BLPos As Single
            Dim TRPos As Single
            BLPos = BLPosition.Longitude
            TRPos = TRposition.Longitude
            ' The two +90 terms cancel, so this is the top latitude minus the bottom latitude.
            LatGrader = (TRposition.Latitude + 90) - (BLPosition.Latitude + 90)
            If BLPos >= 0 And TRPos >= 0 Then
                DiffLongit = TRPos - BLPos
                LongGrader = DiffLongit

            ElseIf BLPos < 0 And TRPos < 0 Then
                DiffLongit = Math.Abs(BLPos - TRPos)
                LongGrader = DiffLongit

            ElseIf BLPos < 0 And TRPos >= 0 Then
                DiffLongit = TRPos + Math.Abs(BLPos)
                LongGrader = DiffLongit


            ElseIf BLPos > 0 And TRPos < 0 Then
                ' This covers a span across the 180 meridian. For example, left 170 and right -150
                ' give 10 + 30 = 40 degrees.
                DiffLongit = (180 - BLPos) + (180 + TRPos)
                LongGrader = DiffLongit


            End If

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try


    End Sub

    Private Shared Sub SetItemSizeAndPrecision()
        'Set the waypoint/runway item size and toolltip precision based latgrader

        Try
            ' Cases are checked top down, so exactly 10 falls into the medium band and exactly 5
            ' into the large band.
            If AwyLabelFont IsNot Nothing Then AwyLabelFont.Dispose()
            Select Case LatGrader

                Case Is > 10

                    Common.ItemSize = MapItemSize.Small
                    AwyLabelFont = New Font(FontFamily.GenericSansSerif, 4)
                    ToolTipPrecision = 25
                    FindNavPrecision = 25

                Case Is > 5

                    Common.ItemSize = MapItemSize.Medium
                    AwyLabelFont = New Font(FontFamily.GenericSansSerif, 6)
                    ToolTipPrecision = 10
                    FindNavPrecision = 10

                Case Else

                    Common.ItemSize = MapItemSize.Large
                    AwyLabelFont = New Font(FontFamily.GenericSansSerif, 8)
                    ' Below 5 degrees the tooltip precision follows the span itself. For example,
                    ' 4.6 gives 5 and 0.4 gives 0.
                    ToolTipPrecision = CInt(LatGrader)
                    FindNavPrecision = 5

            End Select

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    Private Shared Sub SetPoints()
        'Set bottom and topright points of the datagridview

        Try
            ' Five pixels are left free on the left edge. The right edge stops ToolbarWidth short
            ' of MapWidth, so MapWidth 800 gives 760. MapWidth and MapHeight must be set before
            ' SetScale.
            BottomLeftPoint = New clsMapPoint(5, 0)
            TopRightPoint = New clsMapPoint(MapWidth - ToolbarWidth, MapHeight)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    Private Shared Function FindMidPos(ByVal StartPos As clsPosition, ByVal EndPos As clsPosition, ByRef DiffLong As Single) As clsPosition
        Dim MidPosition As clsPosition
        Dim LongStartToCenter As Single
        Dim LongCenterToEnd As Single
        Dim CenterLongitude As Single
        Dim CentrePosition As clsPosition
        Dim EndLongitude As Single
        Dim StartLongitude As Single

        Try
            'Returns the central position between the startpos and endpos as well as returns the total longitude of the given. The total longitude is used togther with the given to determine values for the bottom and topright point of the datagridview.

            If EndPos.Longitude < 0 And StartPos.Longitude > 0 Then
                EndLongitude = EndPos.Longitude
                StartLongitude = StartPos.Longitude
                If StartLongitude + Math.Abs(EndLongitude) < 180 Then 'Longitude crossing the 180 deg longitude
                    If StartLongitude < EndLongitude Then
                        LongStartToCenter = 180 + StartLongitude
                        LongCenterToEnd = 180 - EndPos.Longitude
                        DiffLong = LongStartToCenter + LongCenterToEnd
                        If EndLongitude + DiffLong / 2 > 180 Then
                            ' The centre is wrapped back into -180..180. For example, Start 170
                            ' and End -160 give DiffLong 30. 170 + 15 = 185 becomes -185 and is
                            ' then reflected to -175.
                            CenterLongitude = -180 + (180 - (EndLongitude + DiffLong / 2))
                        Else
                            CenterLongitude = EndLongitude + DiffLong / 2
                        End If
                    Else
                        ' This handles a span through 0. For example, Start 30 and End -20 give
                        ' DiffLong 50 and centre -20 + 25 = 5.
                        LongStartToCenter = Math.Abs(EndLongitude)
                        LongCenterToEnd = StartLongitude
                        DiffLong = LongStartToCenter + LongCenterToEnd
                        If StartLongitude + DiffLong / 2 > 180 Then
                            CenterLongitude = -180 + (180 - (StartLongitude + DiffLong / 2))
                            If CenterLongitude < -180 Then
                                CenterLongitude = -180 - (CenterLongitude + 180)
                            End If
                        Else
                            CenterLongitude = EndLongitude + DiffLong / 2
                        End If

                    End If
                Else
                    If StartLongitude < EndLongitude Then
                        LongStartToCenter = 180 + StartLongitude
                        LongCenterToEnd = 180 - EndLongitude
                        DiffLong = LongStartToCenter + LongCenterToEnd
                        If EndLongitude + DiffLong / 2 > 180 Then
                            CenterLongitude = -180 + (180 - (EndLongitude + DiffLong / 2))
                        Else
                            CenterLongitude = EndLongitude + DiffLong / 2
                        End If
                    Else
                        ' This handles a span across the 180 meridian. For example, Start 170 and
                        ' End -170 give 10 + 10 = 20 and centre 180.
                        LongStartToCenter = 180 + EndLongitude
                        LongCenterToEnd = 180 - StartLongitude
                        DiffLong = LongStartToCenter + LongCenterToEnd
                        If StartLongitude + DiffLong / 2 > 180 Then
                            CenterLongitude = -180 + (180 - (StartLongitude + DiffLong / 2))
                            If CenterLongitude < -180 Then
                                CenterLongitude = -180 - (CenterLongitude + 180)
                            End If


                        Else
                            CenterLongitude = StartLongitude + DiffLong / 2
                        End If
                    End If

                End If
                CentrePosition = New clsPosition((EndPos.Latitude + StartPos.Latitude) / 2, CenterLongitude)


            Else
                ' DiffLong is returned through the ByRef parameter; GetBLTRPositions compares it
                ' with the latitude-based span.
                DiffLong = EndPos.Longitude - StartPos.Longitude
                'If crossing the zero on latitude is flight terminating/beginning in the py pole just before/after crossing the zero lat?

                If StartPos.Latitude < 0 And EndPos.Latitude > 0 Then
                    ' Since StartPos.Latitude is negative here, both branches equal the plain
                    ' average. For example, -30 and 10 give -30 + 40 / 2 = -10.
                    If Math.Abs(StartPos.Latitude) > EndPos.Latitude Then
                        CentrePosition = New clsPosition(StartPos.Latitude + ((EndPos.Latitude + Math.Abs(StartPos.Latitude)) / 2), (EndPos.Longitude + StartPos.Longitude) / 2)

                    Else
                        CentrePosition = New clsPosition(((EndPos.Latitude + Math.Abs(StartPos.Latitude)) / 2) + StartPos.Latitude, (EndPos.Longitude + StartPos.Longitude) / 2)

                    End If
                Else
                    CentrePosition = New clsPosition((EndPos.Latitude + StartPos.Latitude) / 2, (EndPos.Longitude + StartPos.Longitude) / 2)

                End If

            End If
            FindMidPos = CentrePosition

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function
    Private Shared Function Cosinus(ByVal Angle As Double) As Double

        ' The angle is in degrees. For example, 60 gives 0.5.
        Try
            'Returns cosinus.

            Cosinus = Math.Cos(Angle * Math.PI / 180)

        Catch ex As Exception
            Throw New Exception("Error in clsPosition.Cosinus", ex)
        End Try
    End Function

    Public Shared Sub SetBLTRArrDepPositions(ByVal Position As clsPosition)
        'Set the BLTRArrDep positions based on orig bl and tr positions.

        'For a Map to Landscape, meaning: This finds the new positsions based on the ArrDepPosition determined above. Only if Arr and/or Dep is outside the original BL and TR positions.
        'Can be set every moment a call on a sas/eobt is outside the mapshape determined by BL and TR position since only the longest flight is used as 
        'the MapShape defining length.
        Try
            ' The bounds are only ever widened. Setting them to Nothing restarts them from
            ' OrigBLPos and OrigTRPos.
            If BLArrDepPosition Is Nothing Then
                BLArrDepPosition = New clsPosition(OrigBLPos.Latitude, OrigBLPos.Longitude)
            End If
            If TRArrDepPosition Is Nothing Then
                TRArrDepPosition = New clsPosition(OrigTRPos.Latitude, OrigTRPos.Longitude)
            End If
            'Set BL.Longitude
            If OrigBLPos.Longitude < OrigTRPos.Longitude Then
                ' Without a 180-meridian span, a point west of both original edges can move the
                ' left edge; anything else can only move the right edge east.
                If Position.Longitude < OrigBLPos.Longitude And Position.Longitude < OrigTRPos.Longitude Then
                    If Position.Longitude < BLArrDepPosition.Longitude Then BLArrDepPosition.Longitude = Position.Longitude
                Else
                    If Position.Longitude > TRArrDepPosition.Longitude Then TRArrDepPosition.Longitude = Position.Longitude
                End If
            Else
                ' When the original span crosses the 180 meridian, east longitudes under 180 widen
                ' the left side and all others widen the right side.
                If Position.Longitude > 0 And Position.Longitude < 180 Then
                    If Position.Longitude < BLArrDepPosition.Longitude Then BLArrDepPosition.Longitude = Position.Longitude
                Else
                    If Position.Longitude > TRArrDepPosition.Longitude Then TRArrDepPosition.Longitude = Position.Longitude
                End If
            End If

            'Set BL.Latitude
            If OrigBLPos.Latitude > -90 Then
                ' Latitude edges already at a pole are left alone, and positions exactly at a pole
                ' are ignored.
                If Position.Latitude > -90 Then
                    If Position.Latitude < OrigBLPos.Latitude Then
                        If Position.Latitude < BLArrDepPosition.Latitude Then BLArrDepPosition.Latitude = Position.Latitude
                    End If
                End If
            End If

            'Set TR.Latitude
            If OrigTRPos.Latitude < 90 Then
                If Position.Latitude < 90 Then
                    If Position.Latitude > OrigTRPos.Latitude Then
                        If Position.Latitude > TRArrDepPosition.Latitude Then TRArrDepPosition.Latitude = Position.Latitude
                    End If
                End If
            End If

        Catch ex As Exception
            Throw New Exception("clsMap - SetBLTRArrDepPositions", ex)
        End Try
    End Sub

    Public Shared Property MapRegion() As Region
        Get
            MapRegion = pMapRegion
        End Get
        Set(ByVal value As Region)
            pMapRegion = value
        End Set
    End Property

    Public Shared Property BottomLeftPoint() As clsMapPoint
        Get
            BottomLeftPoint = pbottomLeftPoint
        End Get
        Set(ByVal value As clsMapPoint)
            pbottomLeftPoint = value
        End Set
    End Property

    Public Shared Property BottomLeftPosition() As clsPosition
        Get
            BottomLeftPosition = pBottomLeftPosition
        End Get
        Set(ByVal value As clsPosition)
            pBottomLeftPosition = value
        End Set
    End Property

    Public Shared Property TopRightPoint() As clsMapPoint
        Get
            TopRightPoint = ptopRightPoint
        End Get
        Set(ByVal value As clsMapPoint)
            ptopRightPoint = value
        End Set
    End Property

    Public Shared Property TopRightPosition() As clsPosition
        Get
            TopRightPosition = pTopRightPosition
        End Get
        Set(ByVal value As clsPosition)
            pTopRightPosition = value
        End Set
    End Property

    Public Shared Property MapWidth() As Integer
        Get
            MapWidth = pMapWidth
        End Get
        Set(ByVal value As Integer)
            pMapWidth = value
        End Set
    End Property

    Public Shared Property MapHeight() As Integer
        Get
            MapHeight = pMapHeight
        End Get
        Set(ByVal value As Integer)
            pMapHeight = value
        End Set
    End Property

    Public Shared Property MapMidPos() As clsPosition
        Get
            MapMidPos = pMapMidPos
        End Get
        Set(ByVal value As clsPosition)
            pMapMidPos = value
        End Set
    End Property

    Private Shared Function GetShapeRegion(ByVal MapShape As clsMapShape) As Region
        'Creates a region based on the Mapshape which hold 4 positions.

        Try
            Return GetRegion(MapShape.Positions)
        Catch ex As Exception
            Throw New Exception("MapData - GetShapeRegion", ex)
        End Try
    End Function

    Private Shared Function GetRegion(ByVal PositionList As List(Of clsPosition)) As Region
        'Creates a region based on the list of position sent.

        Dim PointArray() As Point
        Dim TypeArray() As Byte
        Dim PointIndex As Integer
        Dim Pos As clsPosition
        Dim MapPoint As clsMapPoint
        Dim Region As Region
        Dim MyGraphicsPath As Drawing2D.GraphicsPath
        Try
            ' Fewer than two positions give Nothing, so callers must check the result before use.
            If PositionList.Count > 1 Then
                Dim size As Integer = PositionList.Count
                ReDim PointArray(size - 1)
                ReDim TypeArray(size - 1)
                For Each Pos In PositionList
                    MapPoint = NewMapPoint(Pos)
                    PointArray(PointIndex) = New Point(MapPoint.x, MapPoint.y)
                    TypeArray(PointIndex) = CByte(1)
                    PointIndex += 1
                Next
                MyGraphicsPath = New Drawing2D.GraphicsPath(PointArray, TypeArray)
                Region = New Region(MyGraphicsPath)
                MyGraphicsPath.Dispose()

            End If
            Return Region
        Catch ex As Exception
            Throw New Exception("MapData - GetRegion", ex)
        End Try
    End Function

    Public Shared Function NewMapPoint(ByVal Pos As clsPosition) As clsMapPoint
        'See below, just to call a function without a datum.

        Try
            ' This uses the current world datum.
            Return NewMapPoint(Pos, clsWorldShape.WorldDatum)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>The airport as a map item, with its map point on the current map.</summary>
    Public Shared Function NewMapPoint(ByVal Apt As SelnoTix.Legacy.NavItems.clsAPT) As clsMapItem
        Dim Item As New clsMapItem(Apt)
        Item.MapPoint = NewMapPoint(Apt.Position)
        Return Item
    End Function

    Public Shared Function NewMapPoint(ByVal Pos As clsPosition, ByVal Datum As Integer) As clsMapPoint
        'Sets the mappoint representing the given with the given datum, it sets the x and y coordinate of the mappoint.
        'Set the Y-attribute of the pointinterface by using the formula ;
        'point.Y =  BottomLeftPoint.Y + TopRightPoint.Y / latgrader * (Latitude of position - Latitude of BottomLeftPosition)
        'Y-attribute can not be higher than Y-attribute of BottomLeftPoint !

        'Set the X-attribute of the pointinterface by using the formula ;
        'point.X = 0 + TopRightPoint.X / LongGrader * (Longitude of position - Longitude of BottomLeftPosition)
        Try
            If Not Pos Is Nothing Then
                Dim DiffLongitude As Double
                Dim DiffLatitude As Double
                Dim x As Integer
                Dim y As Integer
                Dim Longitude As Double = Pos.Longitude
                ' With datum 1, non-positive longitudes are shifted by +360 so a map spanning the
                ' 180 meridian gets one continuous x axis. For example, with
                ' BottomLeftPosition.Longitude 170, a position at -175 becomes 185 and lies 15
                ' degrees into the map.
                If Datum = 1 AndAlso Longitude <= 0 Then Longitude += 360
                DiffLongitude = Longitude - BottomLeftPosition.Longitude
                ' A zero pixel width puts every position at x 0 instead of dividing by zero; the
                ' same holds for y below.
                If TopRightPoint.x = 0 Then
                    x = 0
                Else
                    ' x is scaled against the pixel width left of the toolbar. For example,
                    ' TopRightPoint.x 760, LongGrader 30 and 15 degrees east of the left edge give
                    ' 760 * 0.5 = 380. CInt rounds to the nearest integer, with halves going to
                    ' the even number.
                    x = CInt(TopRightPoint.x * (DiffLongitude / LongGrader))

                End If
                DiffLatitude = Pos.Latitude - BottomLeftPosition.Latitude
                If TopRightPoint.y = 0 Then
                    y = 0
                Else
                    ' Screen y grows downward, so latitude is subtracted from the full height.
                    ' With BottomLeftPoint.y 0 and TopRightPoint.y equal to MapHeight, the
                    ' BottomLeftPosition latitude lands on MapHeight and the top latitude on 0.
                    ' For example, MapHeight 500, LatGrader 20 and 5 degrees above the bottom give
                    ' 500 - 500 * 0.25 = 375.
                    y = CInt((BottomLeftPoint.y + MapHeight) - TopRightPoint.y * (DiffLatitude / LatGrader))

                End If
                Return (New clsMapPoint(x, y) With {.Position = Pos})
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)

        End Try
        ' A null position gives Nothing, and callers that read x or y from the result will then
        ' fail.
        Return Nothing
    End Function


    Public Shared Function NewMapPoint(ByVal Point As clsPoint) As clsMapPoint
        'Sets the positoin-attribute of the mappoint representing the given x and y coordinate.

        Dim MapPoint As clsMapPoint
        Dim Position As clsPosition
        MapPoint = New clsMapPoint(Point)

        Try
            'Set the Longitude of the position-attribute of the pointinterface by using the formula ;
            'point.Latitude = BottomLeftPosition.Latitude + LongGrader / TopRightPoint.Y * (Y-attribute of Pointinterface)

            'Set the Longitude of the position-attribute of the pointinterface by using the formula ;
            'point.Longitude = BottomLeftPosition.Longitude + LongGrader / TopRightPoint.X * (X-attribute of Pointinterface)
            NewMapPoint = MapPoint
            Position = MapPoint.Position
            ' Each axis scales degrees per pixel by the pixel coordinate, offset from
            ' BottomLeftPosition.
            Position.Latitude = CSng(BottomLeftPosition.Latitude + LatGrader / TopRightPoint.y * Point.y)
            Position.Longitude = CSng(BottomLeftPosition.Longitude + LongGrader / TopRightPoint.x * Point.x)


        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    Private Shared Function LinesCross(ByVal Line1 As CrossLine, ByVal Line2 As CrossLine) As Point
        Dim midpoint As Point
        Dim y As Double
        Dim x As Double
        Dim C As Double
        Dim K As Double
        Dim i As Double
        Dim j As Double

        midpoint = New Point(0, 0)
        Try
            'Check if line1 is not vertical.
            If Line1.X2 - Line1.X <> 0 Then

                'Line1 is not vertical so we calculate the constant C for line 1
                C = (Line1.Y2 - Line1.Y) / (Line1.X2 - Line1.X)

            Else
                'Check if line2 is not vertical otherwise Return with x = 0 and y = 0.
                If Line2.X2 - Line2.X <> 0 Then
                    K = (Line2.Y2 - Line2.Y) / (Line2.X2 - Line2.X)
                    ' Line1 is vertical, so x is its X and y follows from Line2. If both are
                    ' vertical, x and y stay 0.
                    j = (K * Line2.X - Line2.Y) * -1
                    'if line1 and line2 are both vertical no crossing is possible.
                    'y = (m*x)-j
                    'x = y/m
                    x = Line1.X
                    'y = m * x - j
                    y = K * Line1.X - (K * Line2.X - Line2.Y)
                End If
                ' Clamping to plus or minus Int32.MaxValue keeps CInt from overflowing when
                ' near-parallel lines meet far away.
                If x > Int32.MaxValue Then
                    midpoint.X = Int32.MaxValue
                Else
                    If x < -Int32.MaxValue Then
                        midpoint.X = -Int32.MaxValue
                    Else
                        midpoint.X = CInt(x)
                    End If
                End If


                If y > Int32.MaxValue Then
                    midpoint.Y = Int32.MaxValue
                Else
                    If y < -Int32.MaxValue Then
                        midpoint.Y = -Int32.MaxValue
                    Else
                        midpoint.Y = CInt(y)
                    End If
                End If

                Return midpoint
            End If
            'Check if line is vertical

            If Line2.X2 - Line2.X <> 0 Then
                'Neither Line1 nor Line2 is vertical so calculate the constant D.
                K = (Line2.Y2 - Line2.Y) / (Line2.X2 - Line2.X)
            Else
                'Line2 is vertical  just calculate x and y based on the line1 gradient unless
                'Line1 is vertical andChecked Above, in that case x and y is calculated 
                'within the if above.

                x = Line2.X
                y = (C * Line2.X - (C * Line1.X - Line1.Y))
                'convert x to an integer if valid other wise return 
                If x > Int32.MaxValue Then
                    midpoint.X = Int32.MaxValue
                Else
                    If x < -Int32.MaxValue Then
                        midpoint.X = -Int32.MaxValue
                    Else
                        midpoint.X = CInt(x)
                    End If
                End If

                'convert y to an integer if valid other wise return 
                If y > Int32.MaxValue Then
                    midpoint.Y = Int32.MaxValue
                Else
                    If y < -Int32.MaxValue Then
                        midpoint.Y = -Int32.MaxValue
                    Else
                        midpoint.Y = CInt(y)
                    End If
                End If

                Return midpoint

            End If
            'Both Line1 and Line2 are not vertical so calculate constant A and B
            'A = y -(c * x ) gives A for Line 1
            'b = y - ( d * x) gives B for line 2

            i = -(C * Line1.X - Line1.Y)
            ' i and j are the y-intercepts of lines y = C*x + i and y = K*x + j. For example, C 1,
            ' i 0, K -1 and j 10 give y = (0 - 10) / (-2) = 5 and x = 5.
            j = -(K * Line2.X - Line2.Y)
            'Check if the lines are parallel or the same such that m1 = m2
            'if so then the midpoint = 0,0
            If C = K And i <> j Then
                ' Parallel lines with different intercepts give (0, 0).
                x = 0
                y = 0
            Else
                If Math.Round(C, 2) = Math.Round(K, 2) And i = j Then
                    ' Slopes equal to two decimals with equal intercepts are treated as one line,
                    ' and Line1's first point is returned.
                    x = Line1.X
                    y = Line1.Y
                Else

                    If C = 0 Then
                        y = Line1.Y
                        x = (j - Line1.Y) / K
                    ElseIf K = 0 Then
                        y = Line2.Y
                        x = (j - Line2.Y) / C
                    Else

                        'still looking for a situation when both a and b = 0

                        'A still depends on the original value of b hence calculating y with 
                        'reference to a>>> y = (b * (A/B) (-a)) / ((A/B) -1) 
                        y = (((i * (K / C)) - j) / ((K / C) - 1))

                        'then x can be found by either A-( C * x ) = y or B - (y/2 = d *x)
                        'we could do something here to make sure it is doing it with reference to a or b if the line is vertical
                        x = ((y - i) / C)
                    End If

                End If
            End If
            'Here need to convert values into integer if we are dealing with small values < 1 and > -1 e.g. y = 999.9
            'will have problems passing to datatype point as point expects an integer


            If x > Int32.MaxValue Then
                midpoint.X = Int32.MaxValue
            Else
                If x < -Int32.MaxValue Then
                    midpoint.X = -Int32.MaxValue
                Else
                    midpoint.X = CInt(x)
                End If
            End If


            If y > Int32.MaxValue Then
                midpoint.Y = Int32.MaxValue
            Else
                If y < -Int32.MaxValue Then
                    midpoint.Y = -Int32.MaxValue
                Else
                    midpoint.Y = CInt(y)
                End If
            End If
            Return midpoint

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    Public Shared Function GetPointList(ByVal MapShape As clsMapShape) As Point()
        'Sets a pointinterfacelist based on the positions present in the clsMapshape using the gobal datum

        Try
            Return GetPointList(MapShape, clsWorldShape.WorldDatum)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    Public Shared Function GetPointList(ByVal MapShape As clsMapShape, ByVal Datum As Integer) As Point()
        'Sets a Pointlist based on the positions present in the clsMapshape using the .

        Dim MapPoint As clsMapPoint
        Dim Pointlist() As Point
        Dim i As Integer
        Try
            ' An empty shape gives a zero-length array.
            ReDim Pointlist(MapShape.Positions.Count - 1)
            For i = 0 To MapShape.Positions.Count - 1
                MapPoint = NewMapPoint(MapShape.Positions.Item(i), Datum)
                Pointlist(i) = New Point(MapPoint.x, MapPoint.y)
            Next

            Return Pointlist
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function
End Class
End Namespace
