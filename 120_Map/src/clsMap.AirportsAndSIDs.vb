' Draws navigation aids, airports and departure points onto the map's graphics surface `g`, taking
' data from `FastroutingData`, `NavRepo` and `NAVDataHelperInstance`. Each public entry point
' gathers items, and private helpers turn them into shapes or labels. The `ViewHandler` flags
' decide which kinds of item are drawn. Positions become pixels through `MapData.NewMapPoint`, and
' the symbol helpers skip points outside the visible area using `InsideMapArea`. Symbol size comes
' from `Common.ItemSize`, so `g`, the map projection and the item size must all be ready before
' any draw call. Errors are rethrown wrapped in a new exception whose message names the map, with
' the original kept as the inner exception.
Imports System.Math
Imports SelnoTix.Domain.ASNAV
Imports ASInterfaces.UserInterfaces
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports PPSData

Partial Public Class clsMap
    Implements IDisposable

    ''' <summary>
    ''' Draws a circle for a VOR, TACAN, NDB or user-defined waypoint when its own view flag is on.
    ''' Any other type, a shape without exactly one position, or a point outside the map gives
    ''' False.
    ''' </summary>
    Private Function DrawNAVCircle(MapShape As SelnoTix.Legacy.MapItems.clsMapShape) As Boolean
        Try
            Dim result As Boolean = False
            Dim LineWidth As Integer = 1
            Dim CanDrawNAVPoint As Boolean = False

            ' Only the four listed types can set the flag. For example, a Waypoint shape leaves it
            ' False, so nothing is drawn.
            If MapShape.Type = MapItemType.VOR Then
                If ViewHandler.DrawVOR Then CanDrawNAVPoint = True
            ElseIf MapShape.Type = MapItemType.TACAN Then
                If ViewHandler.DrawTACAN Then CanDrawNAVPoint = True
            ElseIf MapShape.Type = MapItemType.NDB Then
                If ViewHandler.DrawNDB Then CanDrawNAVPoint = True
            ElseIf MapShape.Type = MapItemType.UDWP Then
                If ViewHandler.DrawUDWP Then
                    CanDrawNAVPoint = True
                End If
            End If

            ' A single position is required because the circle is centred on one point. Shapes
            ' with zero or several positions are ignored instead of failing.
            If CanDrawNAVPoint AndAlso MapShape.Positions.Count = 1 Then
                Dim mapPoint As clsMapPoint = FastroutingData.MapData.NewMapPoint(MapShape.Positions(0))
                If FastroutingData.MapData.InsideMapArea(mapPoint.Position) Then
                    Dim circle As New clsCircle(mapPoint, FastroutingData.Common.ItemSize)
                    Using pen As New Drawing.Pen(MapShape.LineColor, LineWidth)
                        ' The ellipse is drawn inside the square at the circle's top-left corner,
                        ' with width and height both `SizeInPixels`, so it is a true circle
                        ' whatever the item size.
                        g.DrawEllipse(pen, circle.TopLeft.X, circle.TopLeft.Y, circle.SizeInPixels, circle.SizeInPixels)
                    End Using

                    result = True
                End If
            End If

            Return result
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Draws a triangle symbol without checking any view flag. It reads `Positions(0)` without a
    ''' count check, so an empty shape raises an index error, which is rethrown wrapped.
    ''' </summary>
    Private Function DrawNAVTriangle(MapShape As SelnoTix.Legacy.MapItems.clsMapShape) As Boolean
        Try
            Dim result As Boolean = False
            Dim LineWidth As Integer = 1

            Dim mapPoint As clsMapPoint = FastroutingData.MapData.NewMapPoint(MapShape.Positions(0))
            If FastroutingData.MapData.InsideMapArea(mapPoint.Position) Then
                Dim triangle As New clsTriangle(mapPoint, FastroutingData.Common.ItemSize)
                ' Waypoints get a 2-pixel outline so they stand out from other triangle symbols,
                ' which keep the 1-pixel default.
                If MapShape.Type = MapItemType.Waypoint Then
                    LineWidth = 2
                End If
                Using pen As New Drawing.Pen(MapShape.LineColor, LineWidth)
                    g.DrawPolygon(pen, triangle.Points)
                End Using

                result = True
            End If

            Return result
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Draws a star polygon with a pen of the shape's colour and the default width. Like the
    ''' triangle helper, it needs at least one position and consults no view flag.
    ''' </summary>
    Private Function DrawNAVStar(MapShape As SelnoTix.Legacy.MapItems.clsMapShape) As Boolean
        Try
            Dim result As Boolean = False

            Dim mapPoint As clsMapPoint = FastroutingData.MapData.NewMapPoint(MapShape.Positions(0))
            If FastroutingData.MapData.InsideMapArea(mapPoint.Position) Then
                Dim star As New clsMNPSStar(mapPoint, FastroutingData.Common.ItemSize)
                Using pen As New Drawing.Pen(MapShape.LineColor)
                    g.DrawPolygon(pen, star.Points)
                End Using

                result = True
            End If

            Return result
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Passes the search straight to the nav data helper. Terminal points are left out of the
    ''' search unless the caller asks for them.
    ''' </summary>
    Private Function FindClosestNAV(Id As String, RefPos As clsPosition, Optional ShouldIncludeTerminalPoints As Boolean = False) As SelnoTix.Legacy.MapItems.clsMapItem
        Return NAVDataHelperInstance.FindClosestNavMapItem(Id, RefPos, ShouldIncludeTerminalPoints)
    End Function

    ''' <summary>
    ''' Loads a nav item by its numeric NAV id through the same helper. `DrawSid` uses it when a
    ''' departure point has a positive NAV number.
    ''' </summary>
    Private Function LoadNAVFromSQL(Id As Integer, Optional ShouldIncludeTerminalPoints As Boolean = False) As SelnoTix.Legacy.MapItems.clsMapItem
        Return NAVDataHelperInstance.LoadNAVMapItemsFromSQL(Id, ShouldIncludeTerminalPoints)
    End Function

    Public Function LoadAPTFromSQL(ByVal IdList As String) As List(Of clsAPT)
        Try
            Return NAVDataHelperInstance.LoadAPTFromNAV2(IdList)
        Catch ex As Exception
            Throw New Exception("Map - clsMAP", ex)
        End Try
    End Function

    ''' <summary>
    ''' Draws every airport held in `NavRepo.Airports`, logging how long the pass took and how many
    ''' airports the list held.
    ''' </summary>
    Public Sub DrawAPTFromSQL()
        Try
            Dim timeStarted As DateTime = DateTime.Now
            SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Drawing airports")


            ' Each airport passes through `DoDrawAirport`, which applies the view flag and the
            ' minimum-runway filter. An exception from one airport ends the whole pass.
            NavRepo.Airports.ForEach(Sub(item) DoDrawAirport(item))

            SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Drawing airports finished: " & (DateTime.Now - timeStarted).TotalMilliseconds.ToString)
            ' The logged count is the size of the repository list, so it includes airports skipped
            ' by the view flag or the runway filter.
            SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Number of airports drawn: " & NavRepo.Airports.Count.ToString)

        Catch ex As Exception
            Throw New Exception("Map - clsMAP", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Converts the entity and draws its symbol and label only when airports are visible and the
    ''' runway length reaches `ShowAllAirportsMinRwyLength`.
    ''' </summary>
    Private Function DoDrawAirport(airport As SelnoTix.NavigationDatabase.Entity.EAirport) As Boolean
        Try
            If ViewHandler.DrawAPT Then
                Dim apt As clsAPT = ConvertToApt(airport)
                If apt.RwyL >= FastroutingData.StartData.ShowAllAirportsMinRwyLength Then
                    DrawApt(apt)
                    DrawAptLabel(apt)
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Builds a `clsAPT` from a database entity. Elevation and runway length are parsed as Short; a
    ''' value that is not a valid whole number, or is out of Short range, gives 0.
    ''' </summary>
    Private Function ConvertToApt(airport As SelnoTix.NavigationDatabase.Entity.EAirport) As clsAPT
        Dim Elev As Short
        Short.TryParse(CStr(airport.AirportElevation), Elev)
        Dim RwyL As Short
        ' The parsed runway figure is multiplied by 100 when passed on. For example, a stored 85
        ' becomes 8500, and an unparsable value becomes 0.
        Short.TryParse(CStr(airport.LongestRunwayLength), RwyL)
        Dim Id As String = airport.Identifier
        Dim Name As String = ""
        Return New clsAPT(Id, airport.Position.Latitude, airport.Position.Longitude, CInt(airport.MagneticVariation), airport.Name, Elev, RwyL * 100, Name, airport.FIR, airport.IFR, airport.AirportOfEntry)
    End Function

    ''' <summary>
    ''' Gets the airport symbol shape from `APTData` and hands it to `DrawMapShape`, which chooses
    ''' the symbol helper. When airports are hidden the function yields the default False.
    ''' </summary>
    Private Function DrawApt(Apt As clsAPT) As Boolean
        Try
            If ViewHandler.DrawAPT Then
                Dim aptMap As clsMapShape = FastroutingData.APTData.GetMapShape(Apt)
                Return DrawMapShape(aptMap)
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Draws an airport's label through the same `DrawMapShape` path, using the label shape
    ''' `APTData` builds for it.
    ''' </summary>
    Private Function DrawAptLabel(Apt As clsAPT) As Boolean
        Try
            If ViewHandler.DrawAPT Then
                Dim aptLabelMapShape As clsMapShape = FastroutingData.APTData.GetLabelMapShape(Apt)
                Return DrawMapShape(aptLabelMapShape)
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Draws the departure airport's label 4 points larger than normal labels. It is anchored at
    ''' the centre of the airport circle and shifted by the offset that `MapData` gives for
    ''' departure labels.
    ''' </summary>
    Private Function DrawADEPLabelMapShape(MapShape As clsMapShape) As Boolean
        Try
            If ViewHandler.DrawAPT AndAlso MapShape.Positions.Count = 1 Then
                Dim mapPoint As clsMapPoint = FastroutingData.MapData.NewMapPoint(MapShape.Positions(0))
                Dim circle As New clsCircle(mapPoint, FastroutingData.Common.ItemSize)
                Dim circleSize As Integer = circle.SizeInPixels
                Dim fontSize As Integer = Me.LabelSize + 4
                Dim point As Drawing.Point = FastroutingData.MapData.GetADEPLabelOffSetPoint()
                DrawLabel(circle.Center, MapShape.LabelText, fontSize, point)
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Same as the departure label, but uses the destination offset from `MapData`. Separate
    ''' offsets let the labels of nearby airports be placed apart.
    ''' </summary>
    Private Function DrawDESTLabelMapShape(MapShape As clsMapShape) As Boolean
        Try
            If ViewHandler.DrawAPT AndAlso MapShape.Positions.Count = 1 Then
                Dim mapPoint As clsMapPoint = FastroutingData.MapData.NewMapPoint(MapShape.Positions(0))
                Dim circle As New clsCircle(mapPoint, FastroutingData.Common.ItemSize)
                Dim circleSize As Integer = circle.SizeInPixels
                Dim fontSize As Integer = Me.LabelSize + 4
                Dim point As Drawing.Point = FastroutingData.MapData.GetDESTLabelOffSetPoint()
                DrawLabel(circle.Center, MapShape.LabelText, fontSize, point)
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Same as the departure label, but uses the alternate-airport offset.
    ''' </summary>
    Private Function DrawALTLabelMapShape(MapShape As clsMapShape) As Boolean
        Try
            If ViewHandler.DrawAPT AndAlso MapShape.Positions.Count = 1 Then
                Dim mapPoint As clsMapPoint = FastroutingData.MapData.NewMapPoint(MapShape.Positions(0))
                Dim circle As New clsCircle(mapPoint, FastroutingData.Common.ItemSize)
                Dim circleSize As Integer = circle.SizeInPixels
                Dim fontSize As Integer = Me.LabelSize + 4
                Dim point As Drawing.Point = FastroutingData.MapData.GetALTLabelOffSetPoint()
                DrawLabel(circle.Center, MapShape.LabelText, fontSize, point)
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Draws an ordinary airport label at normal size. It uses a fixed offset of 10 pixels right
    ''' and 10 pixels up from the circle centre, because screen Y grows downward.
    ''' </summary>
    Private Function DrawAPTLabelMapShape(MapShape As clsMapShape) As Boolean
        Try
            If ViewHandler.DrawAPT AndAlso MapShape.Positions.Count = 1 Then
                Dim mapPoint As clsMapPoint = FastroutingData.MapData.NewMapPoint(MapShape.Positions(0))
                Dim circle As New clsCircle(mapPoint, FastroutingData.Common.ItemSize)
                Dim circleSize As Integer = circle.SizeInPixels
                Dim fontSize As Integer = Me.LabelSize
                Dim point As New Drawing.Point(10, -10)
                DrawLabel(circle.Center, MapShape.LabelText, fontSize, point)
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Draws the airport circle only when airports are visible. The result of `DrawAptCircle` is
    ''' dropped, so this function yields the default False.
    ''' </summary>
    Private Function DrawAptMapShape(MapShape As clsMapShape) As Boolean
        Try
            If ViewHandler.DrawAPT Then
                DrawAptCircle(MapShape)
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Draws the departure, destination and two alternate airports in that order, skipping any that
    ''' are not set. Where symbols overlap, the one drawn later is on top.
    ''' </summary>
    Public Sub DrawDepDestAlt()
        Try
            If FastroutingData.StartData.ADEP IsNot Nothing Then
                DrawApt(FastroutingData.StartData.ADEP)
                DrawAptLabel(FastroutingData.StartData.ADEP)
            End If
            If FastroutingData.StartData.DEST IsNot Nothing Then
                DrawApt(FastroutingData.StartData.DEST)
                DrawAptLabel(FastroutingData.StartData.DEST)
            End If
            If FastroutingData.StartData.ALT1 IsNot Nothing Then
                DrawApt(FastroutingData.StartData.ALT1)
                DrawAptLabel(FastroutingData.StartData.ALT1)
            End If
            If FastroutingData.StartData.ALT2 IsNot Nothing Then
                DrawApt(FastroutingData.StartData.ALT2)
                DrawAptLabel(FastroutingData.StartData.ALT2)
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMAP", ex)
        End Try
    End Sub

    Public Sub DrawPriceCalcApts()
        Try
            ' Draws only the symbols of the price-calculation airports, with no labels.
            For Each apt As clsAPT In FastroutingData.DataLists.PriceCalcAptList
                DrawApt(apt)
            Next
        Catch ex As Exception
            Throw New Exception("Map - clsMAP", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Draws an airport circle when the shape has exactly one position and that position is inside
    ''' the map area. No view flag is checked here; callers check it.
    ''' </summary>
    Private Function DrawAptCircle(MapShape As clsMapShape) As Boolean
        Try
            Dim result As Boolean = False
            Dim LineWidth As Integer = 1

            If MapShape.Positions.Count = 1 Then
                Dim mapPoint As clsMapPoint = FastroutingData.MapData.NewMapPoint(MapShape.Positions(0))
                Dim circle As New clsCircle(mapPoint, FastroutingData.Common.ItemSize)
                If FastroutingData.MapData.InsideMapArea(mapPoint.Position) Then
                    Using pen As New Drawing.Pen(MapShape.LineColor, LineWidth)
                        g.DrawEllipse(pen, circle.TopLeft.X, circle.TopLeft.Y, circle.SizeInPixels, circle.SizeInPixels)
                    End Using

                    result = True

                End If
            End If

            Return result

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Draws a SID or STAR point circle only when departure points are visible. The second argument
    ''' is passed to `DrawCircle` as given.
    ''' </summary>
    Private Function DrawSIDSTARMapShape(MapShape As clsMapShape) As Boolean
        Try
            If ViewHandler.DrawDepPoints Then
                DrawCircle(MapShape, 3)
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Draws one marker per distinct end point of the departure airport's SIDs. `Map_Action` is
    ''' raised before and after the pass, the second time with the elapsed milliseconds.
    ''' </summary>
    Public Sub DrawSIDFromSQL()
        'Draw SIDS, based on ADEP Only'' ACFType could be used
        Try

            Dim startTime As DateTime = DateTime.Now
            RaiseEvent Map_Action("Drawing SIDs")
            SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Drawing SID")

            ' Items whose payload is not `clsSidData` are skipped by the filter below.
            Dim issidsDeparturePoints As List(Of clsMapItem) = NAVDataHelperInstance.GetSIDMapItemsForAirport(FastroutingData.StartData.ADEP)
            Dim sidsLastPointHash As New Dictionary(Of Integer, clsSidPoint)
            For Each mapItem In issidsDeparturePoints.Where(Function(m) TypeOf (m.Item) Is clsSidData)
                Dim lastSidPoint = DirectCast(mapItem.Item, clsSidData).LastPoint
                ' SIDs are deduplicated by the NAV number of their last point, and the first SID
                ' seen wins. For example, three SIDs ending at the same fix give one marker.
                If Not sidsLastPointHash.ContainsKey(lastSidPoint.NAVNumber) Then
                    sidsLastPointHash.Add(lastSidPoint.NAVNumber, lastSidPoint)
                End If
            Next

            sidsLastPointHash.Values.ToList.ForEach(Sub(item) DrawSidPoint(item))

            Dim stopTime As DateTime = DateTime.Now
            Dim timeTaken As TimeSpan = stopTime.Subtract(startTime)
            RaiseEvent Map_Action("SIDs drawn. The process took " & timeTaken.TotalMilliseconds.ToString & " milliseconds")

        Catch ex As Exception
            Throw New Exception("Map - clsMAP", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as `DrawSIDFromSQL`, but the items come from the helper's departure-points query
    ''' for the departure airport.
    ''' </summary>
    Public Sub DrawDepPointsFromSQL()
        'Draw DepPoints, based on ADEP Only'' ACFType could be used
        Try

            Dim startTime As DateTime = DateTime.Now
            RaiseEvent Map_Action("Drawing DepPoints")
            SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Drawing DepPoints")

            Dim issidsDeparturePoints As List(Of clsMapItem) = NAVDataHelperInstance.GetDepPointsMapItemsForAirport(FastroutingData.StartData.ADEP)
            Dim sidsLastPointHash As New Dictionary(Of Integer, clsSidPoint)
            For Each mapItem In issidsDeparturePoints.Where(Function(m) TypeOf (m.Item) Is clsSidData)
                Dim lastSidPoint = DirectCast(mapItem.Item, clsSidData).LastPoint
                ' The same first-wins deduplication by last-point NAV number applies here.
                If Not sidsLastPointHash.ContainsKey(lastSidPoint.NAVNumber) Then
                    sidsLastPointHash.Add(lastSidPoint.NAVNumber, lastSidPoint)
                End If
            Next

            sidsLastPointHash.Values.ToList.ForEach(Sub(item) DrawSidPoint(item))

            Dim stopTime As DateTime = DateTime.Now
            Dim timeTaken As TimeSpan = stopTime.Subtract(startTime)
            RaiseEvent Map_Action("DepPoints drawn. The process took " & timeTaken.TotalMilliseconds.ToString & " milliseconds")

        Catch ex As Exception
            Throw New Exception("Map - clsMAP", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True as soon as any departure point of any SID in the list lies inside the map area.
    ''' A Nothing list, an empty list, or a list with no such point gives False.
    ''' </summary>
    Private Function ShouldDrawSIDItems(sidList As List(Of clsMapItem)) As Boolean
        If sidList Is Nothing Then
            Return False
        Else
            ' Null entries and items whose payload is not `clsSidData` are filtered out before the
            ' cast, so the loop never sees a wrong type.
            For Each item As clsSidData In sidList.Where(Function(m) m IsNot Nothing).Where(Function(m) TypeOf (m.Item) Is clsSidData).Select(Function(m) m.Item)
                For Each sid In item.DepPoints
                    If FastroutingData.MapData.InsideMapArea(sid.Position) Then
                        Return True
                    End If
                Next
            Next
            Return False
        End If
    End Function

    ''' <summary>
    ''' Runs only when `IsSIDAvailable` accepts this SID for the current user, date, airports and
    ''' aircraft type. It lays out pixel points for the departure-airport-to-SID path, records the
    ''' final point in `DataLists.DepPoints`, and labels it with "(DEP)" when it is on screen.
    ''' </summary>
    Private Function DrawSid(MapItem As SelnoTix.Legacy.MapItems.clsMapItem) As Boolean
        Try
            Dim sid As clsSidData = MapItem.Item
            If IsSIDAvailable(m_CurrentUser, FastroutingData.StartData.STDDate, FastroutingData.StartData.ADEP, FastroutingData.StartData.DEST, sid.ID, sid.LastPoint.ID, FastroutingData.StartData.ACFTType) Then
                Dim mapPoint As clsMapPoint
                Dim itemPoints As Drawing.Point()
                Dim sidPointsPositions() As clsPosition
                Dim labelpospix1 As Drawing.Point
                Dim i As Integer = 0
                ' `itemPoints` has `DepPoints.Count + 1` slots: slot 0 is the departure airport
                ' and one slot follows for each departure point. For example, 3 points give 4
                ' slots, and `i` ends at 4.
                ReDim itemPoints(sid.DepPoints.Count)
                ReDim sidPointsPositions(sid.DepPoints.Count - 1)
                ' `mapPoint` starts at the departure airport, so the first departure point is
                ' measured from the airport in the distance check below.
                mapPoint = FastroutingData.MapData.NewMapPoint(FastroutingData.StartData.ADEP.Position)
                itemPoints(i) = New Drawing.Point(DirectCast(mapPoint, clsPoint).x, DirectCast(mapPoint, clsPoint).y)
                i = i + 1

                Dim tmpNAV As SelnoTix.Legacy.MapItems.clsMapItem
                Dim sidPoint As clsSidPoint

                For j As Integer = 0 To sid.DepPoints.Count - 1
                    sidPoint = sid.DepPoints(j)
                    sidPointsPositions(j) = sidPoint.Position
                Next

                For Each sidPoint In sid.DepPoints
                    Dim AddPoint As Boolean = True
                    ' A positive NAV number loads the nav item directly by id; otherwise the
                    ' closest nav item matching the point's ID is searched near its position.
                    If sidPoint.NAVNumber > 0 Then
                        tmpNAV = LoadNAVFromSQL(sidPoint.NAVNumber)
                    Else
                        tmpNAV = FindClosestNAV(sidPoint.ID, sidPoint.Position)
                    End If
                    If mapPoint IsNot Nothing Then
                        ' A point more than 500 from the previous map point, as measured by
                        ' `GCDistanceTo`, is not projected. Its slot repeats the previous pixel
                        ' point, so no segment stretches to a far-away point.
                        If sidPoint.Position.GCDistanceTo(mapPoint.Position) > 500 Then
                            AddPoint = False
                        End If
                    End If
                    If AddPoint Then mapPoint = FastroutingData.MapData.NewMapPoint(sidPoint.Position)
                    itemPoints(i) = New Drawing.Point(DirectCast(mapPoint, clsPoint).x, DirectCast(mapPoint, clsPoint).y)
                    i = i + 1
                Next

                If FastroutingData.MapData.InsideMapArea(sid.LastPoint.Position) Then
                    ' After the loop, `sidPoint` still holds the last departure point. The
                    ' `Contains` guard keeps a second SID ending at the same ID from adding that
                    ' key again.
                    If FastroutingData.DataLists.DepPoints.Contains(sidPoint.ID) = False Then FastroutingData.DataLists.DepPoints.Add(sidPoint.ID, sid)
                    Dim newMapItem As New clsMapItem(sidPoint)
                    newMapItem.Color = Colors.DepPointsColor
                    ' `itemPoints(i - 1)` is the pixel point of the last departure point, or the
                    ' repeated earlier point if that last point was skipped by the distance check.
                    labelpospix1 = itemPoints(i - 1)

                    If ViewHandler.DrawDepPoints Then
                        ' A label is drawn only when both pixel coordinates are non-zero. A point
                        ' at 0 on either axis gets no label.
                        If labelpospix1.X <> 0 Then
                            If labelpospix1.Y <> 0 Then

                                Dim lbltxt As String = sidPoint.ID
                                Dim textSize As Drawing.SizeF
                                Using stringFormat As New Drawing.StringFormat, measureFont As New Drawing.Font(LabelFont.FontFamily, LabelSize)
                                    ' Measures the ID text with the label font family at
                                    ' `LabelSize`, using `ag`, bounded by the control's size. Only
                                    ' the width is used, for the large-item offset.
                                    textSize = ag.MeasureString(lbltxt, measureFont, Me.Size, stringFormat)
                                End Using
                                If FastroutingData.Common.ItemSize = MapItemSize.Large Then
                                    ' With large items, only " (DEP)" is drawn. It is shifted
                                    ' right by the ID's measured width plus 5 pixels and up 10
                                    ' pixels from the point.
                                    DrawLabel(labelpospix1, " (DEP)", LabelSize, True, False, New Drawing.Point(CInt(textSize.Width + 5), -10), Drawing.Color.Black)
                                Else
                                    ' With other item sizes, the full "ID (DEP)" text is drawn 10
                                    ' pixels right and 10 pixels up from the point.
                                    DrawLabel(labelpospix1, lbltxt & " (DEP)", LabelSize, True, False, New Drawing.Point(10, -10), Drawing.Color.Black)
                                End If
                            End If
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function
End Class
