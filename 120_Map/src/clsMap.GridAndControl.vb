' Draws the map's latitude/longitude grid with GridMora value labels, builds the wind sample
' positions and the great-circle tracks, and draws rotated airway labels, all from the viewport
' and projection held in PPSData.FastroutingData.MapData. Mouse events on the picture box are
' turned into position, click, zoom-start and drag-drop events through shared state: MouseDown
' sets Map_Mouse_Clicked, ClickPos and a drag box, MouseMove may turn the click into a drag, and
' MouseUp raises whichever event is left pending. Screen Y is flipped with MapHeight - e.Y before
' projection, so map points count upward from the bottom edge. The rendered Bitmap and its
' Graphics g can be snapshotted and restored, and LoadBit must rebuild g whenever Image is
' replaced. The remaining properties forward straight to PBox.
Imports SelnoTix.NavigationDataManager
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems


Partial Public Class clsMap
    Implements IDisposable

    ''' <summary>
    ''' Pi, used by Cosinus to turn degrees into radians.
    ''' </summary>
    Public Const PI As Double = 3.141592653589793


    ''' <summary>
    ''' Draws the latitude lines, then the longitude lines, then optionally a GridMora number
    ''' centred in each cell. Each line list records the grid values it drew, and the pixel spacing
    ''' of the first two values is used to centre the labels. Any failure is rethrown wrapped.
    ''' </summary>
    Private Sub CreateGrid()
        Try

            ' Two-point array reused as the endpoints of each grid line.
            Dim Grid() As clsPosition = {Nothing, Nothing}
            Dim GridLine As clsGridLine
            Dim LineStep As Double = 1
            Dim FromStep As Single
            Dim ToStep As Single
            Dim Lat, Lon As Single
            Dim Label As String
            Dim ByteSize As Integer
            Dim LatList As New List(Of Single)
            Dim LonList As New List(Of Single)
            Dim LatLineDistance As Integer
            Dim LonLineDistance As Integer
            Dim MoraFormat As New StringFormat

            'Clear All labels
            Controls.Clear()

            'Load griddata if not loaded already
            If PPSData.FastroutingData.DataLists.GridMoraList.Count = 0 Then LoadGridMoraFromSQL()

            'Decide whether to draw Gridline per 5 or 1 degree
            Select Case PPSData.FastroutingData.MapData.LatGrader
                ' The LatGrader thresholds pick 5° lines above 13, 1° lines above 4, and 0.5°
                ' lines otherwise. ByteSize is the number of decimals kept when rounding the start
                ' value.
                Case Is > 13
                    LineStep = 5
                    ByteSize = 0
                Case Is > 4
                    LineStep = 1
                    ByteSize = 1
                Case Else
                    LineStep = 0.5
                    ByteSize = 1
            End Select

            'Draw Latitude Lines and Create Latitude Label
            FromStep = (Math.Round(PPSData.FastroutingData.MapData.BottomLeftPosition.Latitude / 10, ByteSize) * 10) - LineStep
            ' The loop runs up to just past the top edge. A top of 0 is read as 90, and up to 89
            ' one extra degree is added so a line above the view is still drawn.
            ToStep = PPSData.FastroutingData.MapData.TopRightPosition.Latitude
            If ToStep = 0 Then ToStep = 90
            If ToStep <= 89 Then ToStep += 1

            ' Latitude lines stretch one degree past both side edges so they reach across the
            ' whole view.
            Lon = PPSData.FastroutingData.MapData.BottomLeftPosition.Longitude - 1
            Dim LonRight As Single = PPSData.FastroutingData.MapData.TopRightPosition.Longitude + 1
            While FromStep < ToStep

                'Create Line
                Grid(0) = New clsPosition(FromStep, Lon)
                Grid(1) = New clsPosition(FromStep, LonRight)

                'Create Label
                Label = Grid(0).ToString(clsPosition.PositionFormats.ddmmssN, clsPosition.PositionParts.Latitude)

                'Draw Line
                GridLine = New clsGridLine(Grid, Label)
                DrawGridLine(GridLine)

                ' Only valid latitudes are kept, because this list drives the GridMora lookups and
                ' the cell-height measurement.
                If FromStep >= -90 AndAlso FromStep <= 90 Then LatList.Add(FromStep)

                Dim sk As clsMapPoint
                Dim Endk As clsMapPoint
                ' Once exactly two latitudes are known, the pixel height of one grid cell is
                ' measured. Later additions leave it unchanged.
                If LatList.Count = 2 Then
                    sk = PPSData.FastroutingData.MapData.NewMapPoint(New clsPosition(LatList(0), Lon))
                    Endk = PPSData.FastroutingData.MapData.NewMapPoint(New clsPosition(LatList(1), Lon))
                    LatLineDistance = Math.Abs(sk.y - Endk.y)
                End If

                FromStep = FromStep + LineStep
                ' ReDim without Preserve allocates a fresh array each pass, so the next line's
                ' points are not written into the array handed to the previous clsGridLine.
                ReDim Grid(1)

            End While

            'Draw Longitude Lines and Create Longitude Label
            FromStep = (Math.Round(PPSData.FastroutingData.MapData.BottomLeftPosition.Longitude / 10, ByteSize) * 10) - LineStep

            ' The longitude lines' latitude span is the view widened by one step and clamped to
            ' ±90.
            Dim fromStep1 As Single
            If (PPSData.FastroutingData.MapData.BottomLeftPosition.Latitude - CInt(LineStep)) > 90 Then
                fromStep1 = 90
            ElseIf (PPSData.FastroutingData.MapData.BottomLeftPosition.Latitude - CInt(LineStep)) < -90 Then
                fromStep1 = -90
            Else
                fromStep1 = PPSData.FastroutingData.MapData.BottomLeftPosition.Latitude - CInt(LineStep)
            End If

            Dim toStep1 As Single
            If (PPSData.FastroutingData.MapData.TopRightPosition.Latitude + CInt(LineStep)) > 90 Then
                toStep1 = 90
            ElseIf (PPSData.FastroutingData.MapData.TopRightPosition.Latitude + CInt(LineStep)) < -90 Then
                toStep1 = -90
            Else
                toStep1 = PPSData.FastroutingData.MapData.TopRightPosition.Latitude + CInt(LineStep)
            End If

            'Stop Extract Grid on Line outside Viewpoint
            fromStep1 = fromStep1 - 1
            ' Both ends are then pushed out one more degree, and the top is only pushed while it
            ' is at most 89.
            If toStep1 <= 89 Then toStep1 += 1

            ' The right bound is the left edge plus the visible longitude span plus one step,
            ' stored as an Integer.
            Dim vbk As Integer = PPSData.FastroutingData.MapData.BottomLeftPosition.Longitude + PPSData.FastroutingData.MapData.LongGrader + LineStep

            ' Each pass draws one meridian from fromStep1 to toStep1 and records its longitude for
            ' the label pass and for the cell-width measurement.
            While FromStep < vbk

                'Create Line
                Grid(0) = New clsPosition(fromStep1, FromStep)
                Grid(1) = New clsPosition(toStep1, FromStep)
                Label = Grid(0).ToString(clsPosition.PositionFormats.ddmmssN, clsPosition.PositionParts.Longitude)

                'Draw Line
                GridLine = New clsGridLine(Grid, Label)
                DrawGridLine(GridLine)

                LonList.Add(FromStep)

                Dim sk As clsMapPoint
                Dim Endk As clsMapPoint

                If LonList.Count = 2 Then
                    sk = PPSData.FastroutingData.MapData.NewMapPoint(New clsPosition(fromStep1, LonList(0)))
                    Endk = PPSData.FastroutingData.MapData.NewMapPoint(New clsPosition(fromStep1, LonList(1)))
                    LonLineDistance = Math.Abs(sk.x - Endk.x)
                End If

                FromStep = FromStep + LineStep
                ReDim Grid(1)

            End While

            'Draw Gridmora on Grid
            If ViewHandler.LoadGRIDMora Then

                ' The 0.5° and 1° grids show one stored value per intersection. The 5° grid shows
                ' the maximum of the 25 one-degree cells inside each 5° cell.
                If LineStep = 0.5 OrElse LineStep = 1 Then
                    'Läs in värden från GridMoraList

                    For i = 0 To LatList.Count - 1 ' (0.5,1) 
                        Dim l1 As Single = LatList(i)

                        'Check 0 latitude
                        Dim l11 As Integer
                        ' Only whole-degree latitudes update l11, because the table is indexed by
                        ' integer degrees.
                        If l1 - CInt(l1) = 0 Then l11 = CInt(l1)

                        For j = 0 To LonList.Count - 1
                            Dim l2 As Single = LonList(j)

                            'Check 0 longitude
                            Dim l22 As Integer
                            If l2 - CInt(l2) = 0 Then l22 = CInt(l2)
                            ' Wraps the lookup longitude into -180..179, the range
                            ' GetGridMoraIndex expects.
                            If l22 >= 180 Then l22 = l22 - 360
                            If l22 < -180 Then l22 = l22 + 360

                            Dim k As Integer = GetGridMoraIndex(l11, l22)
                            Dim gridMoraV As Integer = PPSData.FastroutingData.DataLists.GridMoraList(k)

                            ' Only the drawing position is unwrapped to above 180, not the lookup
                            ' value.
                            If l2 > 180 Then l2 = l2 - 360

                            Dim p1 = PPSData.FastroutingData.MapData.NewMapPoint(New clsPosition(l1, l2))

                            Dim strF As SizeF
                            Using moraFont As New Font(LabelFont.FontFamily, 15)
                                strF = g.MeasureString(gridMoraV.ToString(), moraFont, Size, MoraFormat)
                            End Using

                            ' Centres the text in the cell that has the intersection as its
                            ' lower-left corner. For example, a 80×60 px cell and 30×20 text give
                            ' an offset of (25, -40). Y is negative because screen Y grows
                            ' downward.
                            Dim p2 As Point = New Point((LonLineDistance / 2) - (strF.Width / 2), ((-LatLineDistance) / 2) - (strF.Height / 2))
                            DrawLabel(New Point(p1.x, p1.y), gridMoraV.ToString(), 15, p2, Colors.GridMoraColor)
                        Next
                    Next


                ElseIf LineStep = 5 Then
                    For i = 0 To LatList.Count - 1 ' (1, 5) Steg
                        Dim l1 As Single = LatList(i)
                        For j = 0 To LonList.Count - 1
                            Dim l2 As Single = LonList(j)
                            ' -1 stays the label when every row in the block is at or above
                            ' latitude 89.
                            Dim maxV As Integer = -1

                            For l11 = 0 To 4
                                Dim lat1 As Integer = l1 + l11
                                ' Rows at latitude 89 and above are never read, so the row index
                                ' stays below the top row of the table.
                                If (lat1 < 89) Then
                                    For l22 = 0 To 4
                                        Dim lon1 As Integer = l2 + l22
                                        ' Longitudes from 180 move to the negative side: 180 gives
                                        ' -180, 181 gives -179.
                                        If lon1 >= 180 Then lon1 = lon1 - 360

                                        Dim k As Integer = GetGridMoraIndex(lat1, lon1)
                                        Dim gridMoraV As Integer = PPSData.FastroutingData.DataLists.GridMoraList(k)

                                        If (gridMoraV > maxV) Then maxV = gridMoraV
                                    Next
                                End If
                            Next

                            If l2 > 180 Then l2 = l2 - 360

                            Dim p1 = PPSData.FastroutingData.MapData.NewMapPoint(New clsPosition(l1, l2))

                            Dim strF As SizeF
                            Using moraFont As New Font(LabelFont.FontFamily, 15)
                                strF = g.MeasureString(maxV.ToString(), moraFont, Size, MoraFormat)
                            End Using

                            ' Same centring as the finer grid, but with the cell size measured on
                            ' the 5° lines.
                            Dim p2 As Point = New Point((LonLineDistance / 2) - (strF.Width / 2), ((-LatLineDistance) / 2) - (strF.Height / 2))
                            DrawLabel(New Point(p1.x, p1.y), maxV.ToString(), 15, p2, Colors.GridMoraColor)
                        Next
                    Next
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fills WindPositions with a regular latitude/longitude lattice covering the view. The lattice
    ''' is one degree apart, or two when more than 50 degrees of longitude are visible.
    ''' </summary>
    Private Sub CreateWindPositions()
        Try
            Dim LineStep As Single = 1
            Dim FromLon As Single
            Dim FromLat As Single
            Dim ToLat As Single

            WindPositions.Clear()

            ' The start latitude is computed with the 1° step before LineStep may be widened. The
            ' start longitude, computed inside the loop, uses the widened step.
            FromLat = (Math.Round(PPSData.FastroutingData.MapData.BottomLeftPosition.Latitude / 10, 1) * 10) - LineStep
            ToLat = PPSData.FastroutingData.MapData.TopRightPosition.Latitude
            If ToLat = 0 Then ToLat = 90
            If PPSData.FastroutingData.MapData.LongGrader > 50 Then LineStep = 2

            ' The latitude loop ends below the top edge. A top of 0 is read as 90, matching
            ' CreateGrid.
            While FromLat < ToLat
                FromLon = (Math.Round(PPSData.FastroutingData.MapData.BottomLeftPosition.Longitude / 10, 1) * 10) - LineStep
                While FromLon < PPSData.FastroutingData.MapData.BottomLeftPosition.Longitude + PPSData.FastroutingData.MapData.LongGrader + LineStep
                    Dim wp As New clsPosition(FromLat, FromLon)
                    WindPositions.Add(wp)
                    FromLon = FromLon + LineStep
                End While

                FromLat = FromLat + LineStep
            End While


        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Maps whole-degree latitude and longitude to a position in GridMoraList. The list is read as
    ''' rows of 360 longitudes, from -180, for each latitude from -90 upward. For example, lat 0,
    ''' lon 0 gives 180 + 90*360 = 32580, and lat 59, lon 18 gives 198 + 149*360 = 53838. No range
    ''' check is done, so callers must keep Lat within -90..89 and Lon within -180..179.
    ''' </summary>
    Private Function GetGridMoraIndex(ByVal Lat As Integer, ByVal Lon As Integer) As Integer
        Try
            Dim LonStep As Integer = 360    'Antal lon värden per lat .
            Dim RowIndex As Integer
            Dim Index As Integer

            RowIndex = 90 + Lat
            Index = 180 + Lon + RowIndex * LonStep


            Return Index

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Draws the route great circle in the default colour, and only when GCDistanceTo reports at
    ''' least 1 between the two positions.
    ''' </summary>
    Private Sub CreateGreatCircle(ByVal StartPosition As clsPosition, ByVal EndPosition As clsPosition)
        Try
            'Create A Greatcircle track
            'This function recreates the GC-track

            If StartPosition.GCDistanceTo(EndPosition) >= 1 Then
                'Create GreatCircle Track
                CreateGreatCircle(StartPosition, EndPosition, Colors.GreatCircleColor)
            End If

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Splits the great circle into 100 segments using FindIntermediateGCPosition at fractions
    ''' i/100. It appends all 101 positions to GCTrack and draws each segment as a named line.
    ''' </summary>
    Private Sub CreateGreatCircle(ByVal StartPosition As clsPosition, ByVal EndPosition As clsPosition, ByVal Color As System.Drawing.Color)
        Try
            'Create A Greatcircle track
            'This function recreates the GC-track

            Dim NumberOfLines As Integer = 100
            Dim i As Integer
            Dim LP1 As clsPosition
            Dim IP2 As clsPosition

            ' The route course is only set while it is still 0, so the first track drawn sets it
            ' and later alternate tracks leave it unchanged.
            If PPSData.FastroutingData.MapData.GCRouteCourse = 0 Then PPSData.FastroutingData.MapData.GCRouteCourse = StartPosition.CourseTo(EndPosition)

            LP1 = StartPosition
            GCTrack.Add(LP1)
            For i = 1 To NumberOfLines - 1
                IP2 = StartPosition.FindIntermediateGCPosition(EndPosition, i, NumberOfLines)
                GCTrack.Add(IP2)
                NewGreatCircleLine(LP1, IP2, "GC" & i.ToString, Color)
                LP1 = IP2
            Next
            IP2 = EndPosition
            GCTrack.Add(IP2)
            ' After the For loop i holds 100, so the last segment is named "GC101".
            NewGreatCircleLine(LP1, IP2, "GC" & (i + 1).ToString, Color)

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Draws the departure-to-destination track, then destination-to-alternate tracks in green.
    ''' Each track is drawn only when both of its endpoints are set. The alternate tracks skip the
    ''' minimum-distance check.
    ''' </summary>
    Private Sub CreateGreatCircle()
        Try
            If PPSData.FastroutingData.StartData.ADEP IsNot Nothing AndAlso PPSData.FastroutingData.StartData.DEST IsNot Nothing Then
                CreateGreatCircle(PPSData.FastroutingData.StartData.ADEP.Position,
                                  PPSData.FastroutingData.StartData.DEST.Position)
            End If

            If PPSData.FastroutingData.StartData.DEST IsNot Nothing AndAlso PPSData.FastroutingData.StartData.ALT1 IsNot Nothing Then
                CreateGreatCircle(PPSData.FastroutingData.StartData.DEST.Position,
                                  PPSData.FastroutingData.StartData.ALT1.Position, Color.Green)
            End If

            If PPSData.FastroutingData.StartData.DEST IsNot Nothing AndAlso PPSData.FastroutingData.StartData.ALT2 IsNot Nothing Then
                CreateGreatCircle(PPSData.FastroutingData.StartData.DEST.Position,
                                  PPSData.FastroutingData.StartData.ALT2.Position, Color.Green)
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Cosine of an angle given in degrees.
    ''' </summary>
    Private Function Cosinus(ByVal Angle As Double) As Double
        Try
            Return Math.Cos(Angle * PI / 180)
        Catch ex As Exception
            Throw New Exception("Error in clsPosition.Cosinus", ex)
        End Try
    End Function


    ''' <summary>
    ''' Reports the projected pointer position on every move, unless the map is loading. It also
    ''' promotes a pending left click to a drag once the pointer leaves the drag box.
    ''' </summary>
    Private Sub clsMap_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pPBox.MouseMove
        Dim objDragSize As Size = SystemInformation.DragSize
        Try

            If Loading Then
                Return
            End If

            CurrentPos = PPSData.FastroutingData.MapData.NewMapPoint(New clsPoint(e.X, MapHeight - e.Y))
            RaiseEvent Map_PositionMove(CurrentPos)
            RaiseEvent Map_MouseMove(CurrentPos)

            ' Leaving the box with the left button held clears the click flag, so MouseUp takes
            ' the drag-drop branch instead of raising Map_Clicked.
            If dragBoxFromMouseDown <> Rectangle.Empty AndAlso Not dragBoxFromMouseDown.Contains(e.X, e.Y) Then
                If (e.Button = Windows.Forms.MouseButtons.Left AndAlso Map_Mouse_Clicked) Then
                    Map_Mouse_Clicked = False
                    StartDragDrop = True
                End If
            Else

                ' Back inside the box, or with no box set, any started drag is cancelled and
                ' MouseUp raises neither event.
                If StartDragDrop Then
                    StartDragDrop = False
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Ends the drag and raises Map_DragDrop with the release position that MouseUp stored in
    ''' ClickPos.
    ''' </summary>
    Private Sub clsMap_DragDrop()
        Dim p As New clsPoint(ClickPos.x, ClickPos.y)


        Try
            StartDragDrop = False
            RaiseEvent Map_DragDrop(ClickPos.Position)

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Any button marks a pending click. Only the left button records ClickPos, raises the zoom
    ''' start and builds the drag box.
    ''' </summary>
    Private Sub clsMap_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pPBox.MouseDown
        Dim objDragSize As Size = SystemInformation.DragSize
        Try
            Map_Mouse_Clicked = True
            If e.Button = Windows.Forms.MouseButtons.Left Then
                ClickPos = PPSData.FastroutingData.MapData.NewMapPoint(New clsPoint(e.X, MapHeight - e.Y))
                RaiseEvent Map_MouseZoomStart(ClickPos.Position, e)
                ' The drag box is the system drag size centred on the press point. Movement inside
                ' it still counts as a click.
                dragBoxFromMouseDown = New Rectangle(New Point(e.X - (objDragSize.Width / 2), e.Y - (objDragSize.Height / 2)), objDragSize)
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' A pending click raises Map_Clicked at the last MouseMove position and clears the drag box. A
    ''' started drag instead re-projects the release point before raising the drop.
    ''' </summary>
    Private Sub clsMap_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pPBox.MouseUp
        Try
            If Map_Mouse_Clicked Then
                RaiseEvent Map_Clicked(CurrentPos.Position, e)
                dragBoxFromMouseDown = Rectangle.Empty
                Map_Mouse_Clicked = False
            ElseIf StartDragDrop Then
                StartDragDrop = False

                'Load Cursor Position
                ClickPos = PPSData.FastroutingData.MapData.NewMapPoint(New clsPoint(e.X, MapHeight - e.Y))

                'DragDrop Code
                clsMap_DragDrop()

                Map_Mouse_Clicked = False
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards an action text to Map_Action listeners. On failure only the exception text is kept
    ''' in the new exception.
    ''' </summary>
    Public Sub Fastrouting_Action(ByVal ActionText As String)
        Try

            RaiseEvent Map_Action(ActionText)

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' These properties expose the underlying picture box's layout and state without copying any of
    ''' it.
    ''' </summary>
    Public Property AllowDrop As Boolean
        Get
            Return PBox.AllowDrop
        End Get
        Set(value As Boolean)
            PBox.AllowDrop = value
        End Set
    End Property

    Private ReadOnly Property MapWidth As Integer
        Get
            MapWidth = PBox.Width
        End Get
    End Property

    Public ReadOnly Property MapHeight As Integer
        Get
            MapHeight = PBox.Height
        End Get
    End Property

    Public Property Size As Size
        Get
            Return PBox.Size
        End Get
        Set(value As Size)
            PBox.Size = value
        End Set
    End Property

    Public Property Location As Point
        Get
            Return PBox.Location
        End Get
        Set(value As Point)
            PBox.Location = value
        End Set
    End Property

    Public Property TabStop As Boolean
        Get
            Return PBox.TabStop
        End Get
        Set(value As Boolean)
            PBox.TabStop = value
        End Set
    End Property

    Public Property Dock As DockStyle
        Get
            Return PBox.Dock
        End Get
        Set(value As DockStyle)
            PBox.Dock = value
        End Set
    End Property

    Public Property TabIndex As Integer
        Get
            Return PBox.TabIndex
        End Get
        Set(value As Integer)
            PBox.TabIndex = value
        End Set
    End Property

    Public Property Image As Bitmap
        Get
            Return PBox.Image
        End Get
        Set(value As Bitmap)
            PBox.Image = value
        End Set
    End Property

    Public Property Name As String
        Get
            Return PBox.Name
        End Get
        Set(value As String)
            PBox.Name = value
        End Set
    End Property

    Public ReadOnly Property Controls As Control.ControlCollection
        Get
            Return PBox.Controls
        End Get
    End Property

    ''' <summary>
    ''' Forces the picture box to repaint immediately.
    ''' </summary>
    Public Sub Refresh()
        PBox.Refresh()
    End Sub


    ''' <summary>
    ''' An empty IdList returns an empty list without querying. Otherwise each loaded airport is
    ''' projected to a map item.
    ''' </summary>
    Public Function FindAPTs(ByVal IdList As String) As List(Of clsMapItem)
        Dim rval As New List(Of clsMapItem)
        Try
            If IdList <> "" Then LoadAPTFromSQL(IdList).ForEach(Sub(o) rval.Add(PPSData.FastroutingData.MapData.NewMapPoint(o)))
            Return rval
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Wraps the name in slashes to form a one-entry id list and returns the first match's airport,
    ''' or Nothing when none is found.
    ''' </summary>
    Public Function FindAPT(ByVal APTName As String) As clsAPT

        Dim APTList As List(Of clsMapItem)
        Dim APTMapItem As clsMapItem
        Dim APT As clsAPT
        Try

            APT = Nothing

            APTList = FindAPTs("/" & APTName & "/")
            If APTList IsNot Nothing AndAlso APTList.Count > 0 Then
                APTMapItem = APTList(0)
                If APTMapItem IsNot Nothing Then
                    APT = CType(APTMapItem.Item, clsAPT)
                End If
            End If
            FindAPT = APT

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try

    End Function

    ''' <summary>
    ''' Looks the airway up at the flight level taken from the start data.
    ''' </summary>
    Public Function LoadAWYFromSQL(ByVal airwayIdentifier As String, ByVal loadTacanRoutes As Boolean) As clsAirWay
        Try
            Return FindAirway(airwayIdentifier, PPSData.FastroutingData.StartData.FlightLevel, loadTacanRoutes)
        Catch ex As Exception
            Throw New Exception("Map - clsMAP", ex)
        End Try
    End Function

    Public Function LoadAirwayByIdFromSQL(id As Integer) As clsAirWay
        Try
            Return NavigationDataHelperInstance.FindAirwayById(id)
        Catch ex As Exception
            Throw New Exception("Map - clsMAP", ex)
        End Try
    End Function

    ''' <summary>
    ''' Draws a black label box with white text at the segment midpoint, rotated to the segment
    ''' angle. For one-way airways ("F" or "B") it adds a triangle at the end the traffic flows
    ''' toward. Connecting airways are drawn on ConnAg, other airways on ag.
    ''' </summary>
    Private Sub DrawAwyLabel(ByVal LineStart As Point, ByVal LineEnd As Point, ByVal LabelText As String, ByVal OneWay As String, ByVal ConnectingAirway As Boolean, ByVal Color As Color)
        Dim MidPoint As New Point
        Dim MidXPoint As Integer
        Dim MidYPoint As Integer
        Dim LabelPoints(2) As Point

        Try
            Dim Graphic As Graphics
            If ConnectingAirway Then
                Graphic = ConnAg
            Else
                Graphic = ag
            End If

            ' The midpoint is the smaller coordinate plus half the absolute difference. For
            ' example, X from 100 to 40 gives 40 + 30 = 70.
            If LineStart.X < LineEnd.X Then
                MidXPoint = LineStart.X + (Math.Abs(LineEnd.X - LineStart.X) / 2)
            Else
                MidXPoint = LineEnd.X + (Math.Abs(LineEnd.X - LineStart.X) / 2)
            End If

            If LineStart.Y < LineEnd.Y Then
                MidYPoint = LineStart.Y + (Math.Abs(LineEnd.Y - LineStart.Y) / 2)
            Else
                MidYPoint = LineEnd.Y + (Math.Abs(LineEnd.Y - LineStart.Y) / 2)
            End If

            MidPoint = New Point(MidXPoint, MidYPoint)

            Using objMTX As New System.Drawing.Drawing2D.Matrix
                'Translate from screen to Label mid pos
                objMTX.Translate(MidPoint.X, MidPoint.Y)
                'Rotate
                objMTX.Rotate(GetAngle(LineStart, LineEnd))
                'Set transform to graphic object
                Graphic.Transform = objMTX
                Dim LabelStringSize As New SizeF
                Dim LabelRect As Rectangle
                Dim TranslateToMidPoint As Point

                Using Format As New StringFormat
                    ' Measured before the alignment is set, so the size comes from the default
                    ' StringFormat.
                    LabelStringSize = ag.MeasureString(LabelText, PPSData.FastroutingData.MapData.AwyLabelFont, Size, Format)
                    Format.LineAlignment = StringAlignment.Center
                    Format.Alignment = StringAlignment.Center
                    'Skapa rektangel
                    LabelRect = New Rectangle(0, 0, LabelStringSize.Width, LabelStringSize.Height)     'Rektangel med samma storlekt som text
                    ' Centres the box on the rotated origin, shifted up 1 px. For example, 40×12
                    ' text gives a box from (-20,-7) to (20,5).
                    TranslateToMidPoint = New Point(-(LabelStringSize.Width / 2), -(LabelStringSize.Height / 2 + 1))   'Startpunkt
                    LabelRect.Offset(TranslateToMidPoint)
                    If Not OneWay Is Nothing Then
                        If OneWay = "F" OrElse OneWay = "B" Then
                            'Svarta ut vingen och locka det högra hörnet
                            If OneWay = "B" AndAlso LineStart.X >= LineEnd.X OrElse OneWay = "F" AndAlso LineEnd.X > LineStart.X Then
                                LabelPoints(0) = New Point(0, 0)
                                LabelPoints(1) = New Point(0, LabelRect.Height)
                                LabelPoints(2) = New Point(LabelRect.Height / 2, LabelRect.Height / 2)
                                TranslateToMidPoint = New Point(LabelStringSize.Width / 2, -(LabelStringSize.Height / 2 + 1))   'Startpunkt
                            ElseIf OneWay = "F" AndAlso LineStart.X >= LineEnd.X OrElse OneWay = "B" AndAlso LineEnd.X > LineStart.X Then
                                LabelPoints(0) = New Point(0, 0)
                                LabelPoints(1) = New Point(0, LabelRect.Height)
                                LabelPoints(2) = New Point(-(LabelRect.Height / 2), LabelRect.Height / 2)
                            End If
                            LabelPoints(0).Offset(TranslateToMidPoint)
                            LabelPoints(1).Offset(TranslateToMidPoint)
                            LabelPoints(2).Offset(TranslateToMidPoint)
                        End If
                    End If

                    Using objBackground As New SolidBrush(Color.Black)
                        Graphic.FillRectangle(objBackground, LabelRect)
                        If Not OneWay Is Nothing Then
                            If OneWay = "F" OrElse OneWay = "B" Then
                                Graphic.FillPolygon(Brushes.Black, LabelPoints)
                            End If
                        End If
                    End Using

                    Using objForground As New SolidBrush(Color.White)
                        Try
                            ' The text is drawn at the origin with centred alignment, so it sits
                            ' on the midpoint. A drawing failure is ignored, and the transform is
                            ' still reset.
                            Graphic.DrawString(LabelText, PPSData.FastroutingData.MapData.AwyLabelFont, objForground, 0, 0, Format)
                        Catch
                        End Try
                    End Using
                End Using

                'Reset Transform
                objMTX.Reset()
                'Set Tranform to graphicsObject
                Graphic.Transform = objMTX
            End Using

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    Private Sub DrawAwyLabel(ByVal LineStart As Point, ByVal LineEnd As Point, ByVal LabelText As String, ByVal OneWay As String, ByVal ConnectingAirway As Boolean)
        Try
            DrawAwyLabel(LineStart, LineEnd, LabelText, OneWay, ConnectingAirway, Color.Black)

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Composites both airway-label layers onto the map, with the connecting-airway labels drawn
    ''' last so they sit on top.
    ''' </summary>
    Public Sub UpdateAwyLabels()
        Try
            g.DrawImage(_airwayLabelsBmp, New Point(0, 0))
            g.DrawImage(_ConnAirwayLabelsBmp, New Point(0, 0))
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps a copy of the current image so LoadBit can restore it later.
    ''' </summary>
    Public Sub SaveBit()
        Try
            _bit = CType(Image.Clone(), Bitmap)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces Image with a copy of the snapshot, or with a blank map-sized bitmap if there is
    ''' none. The old Graphics and image are disposed, and g is recreated on the new image, because
    ''' the old g still targets the replaced bitmap.
    ''' </summary>
    Public Sub LoadBit()
        Try
            Dim oldImage As Bitmap = Image
            If _bit Is Nothing Then
                Image = New Bitmap(MapWidth, MapHeight)
            Else
                Image = CType(_bit.Clone(), Bitmap)
            End If
            If g IsNot Nothing Then g.Dispose()
            If oldImage IsNot Nothing Then oldImage.Dispose()
            g = Graphics.FromImage(Image)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    Public Sub SaveToFile(ByVal Filename As String)
        Try
            SaveToFile(Filename, New Size(0, 0))
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' A 0×0 size saves the image at its own size. Otherwise a scaled copy is drawn and saved. The
    ''' local _bit here hides the snapshot field, so the snapshot is not affected.
    ''' </summary>
    Public Sub SaveToFile(ByVal Filename As String, ByVal PictureSize As Size)
        Try
            If PictureSize.Height = 0 AndAlso PictureSize.Width = 0 Then
                Image.Save(Filename)
            Else
                Using _bit As New Bitmap(PictureSize.Width, PictureSize.Height)
                    Using g1 As Graphics = Graphics.FromImage(_bit)
                        g1.DrawImage(Image, 0, 0, _bit.Width, _bit.Height)
                    End Using
                    _bit.Save(Filename)
                End Using
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    Public Sub Print()
    End Sub

    ''' <summary>
    ''' Only sets the shared LoadAll flag; nothing is loaded here.
    ''' </summary>
    Public Sub LoadAllData()

        Try

            PPSData.FastroutingData.Common.LoadAll = True

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub


End Class
