' Calculates route distances, answers SID and STAR availability and ATC-only questions by
' delegating to NavigationDataHelper, and draws standard routes, price-calculation legs, route
' lines and airways onto the map graphics g. CreateSRS is the main drawing path. It fills the
' shared SRSList once, with the RAD routes appended to it, and filters each route by direction and
' detour against ADEP and DEST. Each route that passes goes to DrawSRS or DrawSRSArrow, and routes
' that join the current item are held back and drawn last in their own colour.
' DrawDepDestAWYFromSQL collects airway names from the items in DepDestNAVList and draws the
' matching airways. Every method wraps failures in a new Exception with a short context string, so
' the original error is available as InnerException.
Option Strict On
Option Explicit On

Imports SelnoTix.Legacy
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.Domain.ASNAV
Imports SelnoTix.Utility.ASErrorHandling
Imports System.Drawing.Drawing2D

Partial Public Class clsMap
    Implements IDisposable

    ''' <summary>
    ''' Asks the NavigationDataHelper instance built on the start data's nav data set about the
    ''' given SID at the departure airport, and returns its answer unchanged.
    ''' </summary>
    Public Function IsSIDByATCOnly(departureAirport As clsAPT, ByVal sidIdentifier As String) As Boolean
        Try
            Return NavigationDataHelper.Instance(PPSData.FastroutingData.StartData.NAVDataSet).IsSIDByATCOnly(departureAirport, sidIdentifier)
        Catch ex As Exception
            Throw New Exception("STARData - IsSTARByATCOnly", ex)
        End Try
    End Function

    ''' <summary>
    ''' Loads the SID/STAR availability list on first use, then checks the STAR against it through
    ''' the list overload. When no rows come back, the list stays empty and the check still runs
    ''' against that empty list.
    ''' </summary>
    Public Shared Function IsSTARAvailable(ByVal user As ASInterfaces.UserInterfaces.IUser, stdDateTime As Date, adep As clsAPT, dest As clsAPT, starId As String, pointId As String, acftType As String) As Boolean
        Try
            ' The load runs only while the list is empty and no earlier load came back empty. For
            ' example, a first call with 0 rows triggers the load, and if the list still has 0
            ' rows the flag turns True, so later calls skip reloading.
            If PPSData.FastroutingData.DataLists.SIDSTARCSVList.Count = 0 AndAlso (Not m_NoSIDSTARAvlbDataFound) Then
                PPSData.FastroutingData.FileData.LoadSIDSTARAvlb(user, adep, dest)
                m_NoSIDSTARAvlbDataFound = (PPSData.FastroutingData.DataLists.SIDSTARCSVList.Count = 0)
            End If

            Return IsSTARAvailable(PPSData.FastroutingData.DataLists.SIDSTARCSVList, stdDateTime, adep, dest, starId, pointId, acftType)
        Catch ex As Exception
            Throw New Exception("STARData - IsSTARAvailable", ex)
        End Try
    End Function

    ''' <summary>
    ''' Overload that takes the closure list explicitly, so callers can test availability against
    ''' any list. It forwards to the shared NavigationDataHelper.IsSTARAvailable.
    ''' </summary>
    Public Shared Function IsSTARAvailable(sidStarClosureList As List(Of clsSIDSTARClosure), stdDateTime As Date, adep As clsAPT, dest As clsAPT, starId As String, pointId As String, acftType As String) As Boolean
        Try
            Return NavigationDataHelper.IsSTARAvailable(sidStarClosureList, stdDateTime, adep, dest, starId, pointId, acftType)
        Catch ex As Exception
            Throw New Exception("STARData - IsSTARAvailable", ex)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to the same helper instance as IsSIDByATCOnly, passing the STAR identifier
    ''' together with the point identifier.
    ''' </summary>
    Public Function IsSTARByATCOnly(destinationAirport As clsAPT, ByVal starIdentifier As String, pointIdentifier As String) As Boolean
        Try
            Return NavigationDataHelper.Instance(PPSData.FastroutingData.StartData.NAVDataSet).IsSTARByATCOnly(destinationAirport, starIdentifier, pointIdentifier)
        Catch ex As Exception
            Throw New Exception("STARData - IsSTARByATCOnly", ex)
        End Try
    End Function

    ''' <summary>
    ''' Draws great-circle legs between consecutive airports in PriceCalcAptList, in list order, so
    ''' n airports give n-1 legs and fewer than two draw nothing. DrawGreatcircle is on only while
    ''' drawing and is reset in Finally, so an exception cannot leave it set.
    ''' </summary>
    Public Sub DrawPriceCalcRoute()
        Dim fromPosition As Navigation.clsPosition = Nothing

        Try
            ViewHandler.DrawGreatcircle = True

            For Each item As clsAPT In PPSData.FastroutingData.DataLists.PriceCalcAptList
                ' The first airport only seeds fromPosition; each later airport draws a leg from
                ' the previous one.
                If fromPosition IsNot Nothing Then
                    CreateGreatCircle(fromPosition, item.Position, MapItems.Colors.PriceCalcRouteLineColor)
                End If

                fromPosition = item.Position
            Next
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        Finally
            ViewHandler.DrawGreatcircle = False
        End Try
    End Sub

    ''' <summary>
    ''' Sums the route length item by item, starting from the ADEP position. A SID adds its own Dist
    ''' and moves the cursor to its last point. A STAR adds the gap from the cursor to its first
    ''' point plus its own Dist. Any other item adds the great-circle leg from the cursor to its
    ''' position. Example: ADEP, then point A 100 away, then a STAR whose first point is 50 beyond A
    ''' with Dist 30 gives 100 + 50 + 30 = 180.
    ''' </summary>
    Public Function CalcRouteDistance(RouteObjects As PPSData.clsRouteObjects) As Integer
        Const Category = NameOf(CalcRouteDistance)
        Dim fromPos As Navigation.clsPosition = Nothing
        Dim res As Integer
        Dim distance As Double = 0

        Try
            ' With no ADEP the cursor starts as Nothing, so the first plain item adds no leg and
            ' only sets the cursor.
            If PPSData.FastroutingData.StartData.ADEP IsNot Nothing Then
                fromPos = PPSData.FastroutingData.StartData.ADEP.Position
            End If

            ' A missing route or a missing item list counts as distance 0.
            If RouteObjects Is Nothing OrElse RouteObjects.Items Is Nothing Then Return 0

            For Each mapitem In RouteObjects.Items
                If mapitem Is Nothing Then Continue For

                If mapitem.Type = MapItems.MapItemType.SID Then
                    If mapitem.Item Is Nothing Then Continue For
                    Dim sid As clsSidData = DirectCast(mapitem.Item, clsSidData)
                    If sid Is Nothing Then
                        Continue For
                    End If
                    ' A Dist of 0 is treated as not yet computed, so CalculateDistance fills it in
                    ' on the SID object itself.
                    If sid.Dist = 0 Then
                        sid.CalculateDistance()
                    End If
                    distance += sid.Dist
                    ' No leg from the cursor to the SID's start is added; only the SID's own Dist
                    ' counts. The cursor then jumps to the SID's last point, but only when that
                    ' point has a position.
                    If sid.LastPoint.Position IsNot Nothing Then
                        fromPos = sid.LastPoint.Position
                    End If
                ElseIf mapitem.Type = MapItems.MapItemType.STAR Then
                    If mapitem.Item Is Nothing Then Continue For
                    Dim star As clsStarData = DirectCast(mapitem.Item, clsStarData)
                    If star Is Nothing Then
                        Continue For
                    End If
                    If star.Dist = 0 Then
                        star.CalculateDistance()
                    End If
                    ' The gap to the STAR entry is added only when both the cursor and the first
                    ' point have positions. The cursor is then left at the STAR's first point, not
                    ' at its last.
                    If star.FirstPoint.Position IsNot Nothing Then
                        If fromPos IsNot Nothing Then distance += fromPos.GCDistanceTo(star.FirstPoint.Position)
                        fromPos = star.FirstPoint.Position
                    End If
                    distance += star.Dist
                Else
                    ' An item without a position adds nothing and also sets the cursor to Nothing,
                    ' so the leg after it is skipped as well.
                    If fromPos IsNot Nothing AndAlso mapitem.Position IsNot Nothing Then
                        distance += fromPos.GCDistanceTo(mapitem.Position)
                    End If
                    fromPos = mapitem.Position
                End If
            Next

            ' Math.Round with 0 digits uses banker's rounding by default, so 180.5 becomes 180 and
            ' 181.5 becomes 182.
            res = CInt(Math.Round(distance, 0))
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
        Return res
    End Function


    ''' <summary>
    ''' Draws one route-line item as a straight screen segment between its projected start and end,
    ''' and adds its ID label at the end point when route labels are on. The segment is drawn only
    ''' if at least one endpoint is inside the map area. A line that crosses the view with both ends
    ''' outside is therefore not drawn.
    ''' </summary>
    Private Function DrawRouteLine(MapItem As MapItems.clsMapItem) As Boolean
        Dim RouteLine As MapItems.clsRouteLine
        Dim MapPoint As MapItems.clsMapPoint
        Dim PointsOnScreen(1) As Point
        Dim Positions(1) As Navigation.clsPosition
        Dim strLabel As String

        Try
            RouteLine = DirectCast(MapItem.Item, MapItems.clsRouteLine)

            Positions(0) = RouteLine.StartPosition
            Positions(1) = RouteLine.EndPosition

            ' NewMapPoint projects a geographic position to screen x and y. Both ends are
            ' projected before the visibility test.
            MapPoint = PPSData.FastroutingData.MapData.NewMapPoint(RouteLine.StartPosition)
            PointsOnScreen(0) = New Point(MapPoint.x, MapPoint.y)

            MapPoint = PPSData.FastroutingData.MapData.NewMapPoint(RouteLine.EndPosition)
            PointsOnScreen(1) = New Point(MapPoint.x, MapPoint.y)

            If PPSData.FastroutingData.MapData.InsideMapArea(RouteLine.StartPosition) OrElse
               PPSData.FastroutingData.MapData.InsideMapArea(RouteLine.EndPosition) Then

                ' Draw line
                Using routePen As New Pen(MapItem.RouteColor, RouteLineSize)
                    ' The pen is created on each call with RouteLineSize as its width and disposed
                    ' by Using.
                    g.DrawLine(routePen, PointsOnScreen(0), PointsOnScreen(1))
                End Using

                ' Draw Id
                strLabel = Nothing
                Try
                    strLabel = RouteLine.ID
                Catch
                End Try
                If strLabel Is Nothing Then
                    strLabel = RouteLine.ID
                End If

                If ViewHandler.DrawRouteLabels Then
                    ' The label is anchored at the end point, offset 10 to the right and 10 up, in
                    ' a size two above LabelSize.
                    DrawLabel(PointsOnScreen(1), strLabel, LabelSize + 2, New Point(10, -10), MapItem.RouteColor)
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Fills SRSList for the current ADEP, DEST and flight level only when the list is empty, so
    ''' repeated calls reuse the stored list. Start and finish messages are raised through
    ''' Map_Action.
    ''' </summary>
    Public Sub LoadSRS()
        Const Category As String = NameOf(LoadSRS)

        Dim loadProcess As New MapProcess

        Try

            If PPSData.FastroutingData.DataLists.SRSList.Count = 0 Then
                loadProcess.Start("Loading Standard Routes")
                RaiseEvent Map_Action(loadProcess.ToString())

                PPSData.FastroutingData.DataLists.SRSList = NAVDataHelperInstance.GetSRSItems(PPSData.FastroutingData.StartData.ADEP, PPSData.FastroutingData.StartData.DEST, PPSData.FastroutingData.StartData.FlightLevel, False)

                loadProcess.Stop("Standard Routes loaded.")
                RaiseEvent Map_Action(loadProcess.ToString())
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads RADSRSList only when it is empty and appends each of its routes to SRSList, so
    ''' CreateSRS filters and draws them together with the ordinary routes. The guard looks only at
    ''' RADSRSList, so the append happens once for each load that fills it.
    ''' </summary>
    Public Sub LoadRADSRS()
        Const Category = NameOf(LoadRADSRS)

        Dim loadProcess As New MapProcess

        Dim radSRS As clsSRSData
        Try

            If PPSData.FastroutingData.DataLists.RADSRSList.Count = 0 Then
                loadProcess.Start("Loading RAD Standard Routes")
                RaiseEvent Map_Action(loadProcess.ToString())

                PPSData.FastroutingData.DataLists.RADSRSList = NAVDataHelperInstance.GetRADSRSItems(PPSData.FastroutingData.StartData.ADEP, PPSData.FastroutingData.StartData.DEST, PPSData.FastroutingData.StartData.FlightLevel)

                For Each radSRS In PPSData.FastroutingData.DataLists.RADSRSList
                    PPSData.FastroutingData.DataLists.SRSList.Add(radSRS)
                Next

                loadProcess.Stop("RAD Standard Routes Loaded")
                RaiseEvent Map_Action(loadProcess.ToString())

            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try

    End Sub

    ''' <summary>
    ''' When DrawSRS is enabled, refreshes the route and track lists and draws the
    ''' opposite-direction track sets on request. It then draws each route in SRSList that passes
    ''' the direction and detour filters. Routes that start at the current item, or pass through it
    ''' while starting at a point already in Objects, are collected instead. They are drawn last in
    ''' ConnectingSRSColor, so they overlay the others.
    ''' </summary>
    Public Sub CreateSRS(Objects As PPSData.clsRouteObjects)
        Dim ConnectingSRS As New List(Of MapItems.clsMapItem)
        Dim CurrentItemID As String
        Dim SRSOkay As Boolean
        Dim StartCourseToDest As Double
        Dim StartCourseMin As Double
        Dim StartCourseMax As Double
        Dim mapItem As MapItems.clsMapItem
        Dim DistanceADEPDEST As Double

        Try
            If ViewHandler.DrawSRS Then
                LoadSRS()
                LoadRADSRS()
                ClearNATSRS()
                LoadNAT()
                LoadAUSOTS()
                LoadPACOTS()

                ' With no current item the ID becomes an empty string, so the connection test
                ' below runs without a null check.
                If PPSData.FastroutingData.Common.CurrentItem Is Nothing Then
                    CurrentItemID = ""
                Else
                    CurrentItemID = PPSData.FastroutingData.Common.CurrentItem.Id
                End If

                If PPSData.FastroutingData.StartData.LoadOppositeNAT Then
                    DrawOppositeNAT()
                End If
                If PPSData.FastroutingData.StartData.LoadOppositeAUSOTS Then
                    DrawOppositeAUSOTS()
                End If
                If PPSData.FastroutingData.StartData.LoadOppositePACOTS Then
                    DrawOppositePACOTS()
                End If
                ' First calculate the course toward the destination
                ' and store that course together with a 80 degree span
                StartCourseToDest = PPSData.FastroutingData.StartData.ADEP.Position.CourseTo(PPSData.FastroutingData.StartData.DEST.Position)
                ' The accepted course window is 80 degrees on either side of the ADEP-to-DEST
                ' course, wrapped into 0 to 360. For example, a course of 30 gives Min 310 and Max
                ' 110, a window that crosses 360.
                StartCourseMin = StartCourseToDest - 80
                If StartCourseMin < 0 Then StartCourseMin = 360 + StartCourseMin
                StartCourseMax = StartCourseToDest + 80
                If StartCourseMax >= 360 Then StartCourseMax = StartCourseMax - 360

                ' The direct ADEP-to-DEST distance is the baseline for the 1.5 times detour limit
                ' below.
                DistanceADEPDEST = PPSData.FastroutingData.StartData.ADEP.Position.GCDistanceTo(PPSData.FastroutingData.StartData.DEST.Position)

                For Each SRS In PPSData.FastroutingData.DataLists.SRSList
                    If SRS IsNot Nothing Then
                        ' SRSOkay is reset to True for each route. A route with fewer than two
                        ' points skips every check and is neither drawn nor collected.
                        SRSOkay = True
                        ' Check the direction
                        If SRS.SRSPoints.Count > 1 Then
                            ' Direction is judged only from the route's first point to its last
                            ' point, not from its individual legs.
                            If Not SRS.FirstPoint.Position.CourseBetweenMinMax(SRS.LastPoint.Position, StartCourseMin, StartCourseMax) Then
                                ' Not in the right direction, don't draw it
                                SRSOkay = False
                            End If

                            ' Check the distance
                            If SRS.Distance = 0 Then
                                ' A Distance of 0 is treated as not yet computed and is filled in
                                ' on the route object.
                                SRS.CalculateDist()
                            End If

                            ' Organised tracks, and routes whose Type ends with APT, skip the
                            ' detour filter. For the others, ADEP to first point, plus route
                            ' length, plus last point to DEST must not exceed 1.5 times the direct
                            ' distance. With a direct 1000, 200 + 900 + 450 = 1550 is rejected and
                            ' 200 + 700 + 400 = 1300 passes.
                            If Not SRS.IsMNPSTrack Then
                                If String.IsNullOrEmpty(SRS.Type) OrElse
                                   Not SRS.Type.EndsWith("APT") Then
                                    ' Filter out points at the end of the SRS that would result
                                    ' in unwanted big detours 
                                    If (PPSData.FastroutingData.StartData.ADEP.Position.GCDistanceTo(SRS.FirstPoint.Position) +
                                       SRS.Distance +
                                       SRS.LastPoint.Position.GCDistanceTo(PPSData.FastroutingData.StartData.DEST.Position)) > (DistanceADEPDEST * 1.5) Then
                                        SRSOkay = False
                                    End If
                                End If
                            End If

                            If SRSOkay Then
                                ' Create Mapitem
                                mapItem = New MapItems.clsMapItem(SRS)

                                ' Check if the SRS is connected to a point already in the route
                                If SRS.FirstPointId() = CurrentItemID OrElse (SRS.ContainsPoint(CurrentItemID) AndAlso Objects.ContainsId(SRS.FirstPointId)) Then
                                    ' A route counts as connecting if it starts at the current
                                    ' item, or contains the current item and starts at a point
                                    ' already in Objects.
                                    mapItem.Color = MapItems.Colors.ConnectingSRSColor
                                    ConnectingSRS.Add(mapItem)
                                Else
                                    mapItem.Color = MapItems.Colors.SRSColor
                                    ' Connecting SRS are drawn later (in Green)
                                    If SRS.IsMNPSTrack Then
                                        ' MNPS/Organised track route
                                        DrawSRS(mapItem)
                                    Else
                                        ' Ordinary routes get only a direction arrow on their
                                        ' first leg, while organised tracks get their full
                                        ' polyline.
                                        DrawSRSArrow(mapItem)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                ' Now draw the connecting SRS (in Green).
                If ConnectingSRS.Count > 0 Then
                    ' GreenSRS is set True only when at least one connecting route exists, and it
                    ' is not reset in this method.
                    GreenSRS = True

                    For Each MapItemLoopVariable In ConnectingSRS
                        DrawSRS(MapItemLoopVariable)
                    Next
                End If

            End If
        Catch ex As Exception
            Throw New Exception("clsMap - CreateSRS", ex)
        End Try
    End Sub

    ' Return true when the FromItem and ToItem are connected via
    ' the same Standard Route
    Public Function OnSameSRS(RouteObjects As PPSData.clsRouteObjects, FromItem As MapItems.clsMapItem, ToItem As MapItems.clsMapItem) As Boolean
        Dim res As Boolean = False
        Dim SRSPoint As clsSRSData.clsSRSPoint
        Dim FindFromItem As Boolean

        Try

            For Each SRS In PPSData.FastroutingData.DataLists.SRSList
                If SRS Is Nothing Then Continue For

                ' Only routes that start on the current route or at FromItem are searched. Within
                ' such a route, ToItem counts only if it appears at or after FromItem. With points
                ' A, B, C, the pair A to C gives True and C to A gives False.
                If RouteObjects.ContainsId(SRS.FirstPointId) OrElse SRS.FirstPointId() = FromItem.Id Then
                    ' Check if SRS contains FromItem and ToItem
                    For Each SRSPoint In SRS.SRSPoints
                        If SRSPoint.ID = FromItem.Id Then
                            FindFromItem = True
                        End If

                        If FindFromItem Then
                            If SRSPoint.ID = ToItem.Id Then
                                res = True
                                Exit For
                            End If
                        End If
                    Next

                    If res Then Exit For
                End If
                ' The flag is reset for each route, so a FromItem match in one route cannot pair
                ' with a ToItem in another.
                FindFromItem = False
            Next

            Return res
        Catch ex As Exception
            Throw New Exception("clsMap - OnSameSRS", ex)
        End Try
    End Function

    ''' <summary>
    ''' Draws a route as a polyline of segments between its projected points. A segment is drawn
    ''' only when both its points have positions, and only if InsideMapArea accepts the route's
    ''' positions. For NAT, PACOTS and AUSOTS tracks it also places the identifier label at a middle
    ''' point.
    ''' </summary>
    Private Function DrawSRS(MapItem As MapItems.clsMapItem) As Boolean
        Dim SRS As clsSRSData
        Dim MapPoint As MapItems.clsMapPoint
        Dim PointsOnScreen() As Point
        Dim Positions As New List(Of Navigation.clsPosition)
        Dim SRSPoint As clsSRSData.clsSRSPoint
        Dim CurrentPointOnScreen As Point
        Dim PrevPointOnScreen As Point
        Dim PointCount As Integer = 0
        Dim CurrPoint As Integer = 0
        Dim ValidDrawPoint As Boolean
        Dim PointsPerSection As Integer
        Dim lineThickness As Integer

        Try
            If ViewHandler.DrawSRS Then

                SRS = DirectCast(MapItem.Item, clsSRSData)

                If SRS.SRSPoints Is Nothing Then
                    Exit Function
                End If

                PointCount = SRS.SRSPoints.Count
                ReDim PointsOnScreen(PointCount - 1)

                If SRS.IsMNPSTrack Then
                    If SRS.Identifier.ToUpper.StartsWith("NAT") OrElse
                       SRS.Identifier.ToUpper.StartsWith("PACOTS") OrElse
                       SRS.Identifier.ToUpper.StartsWith("AUSOTS") Then
                        ' The label index is about half the point count, stepped back by one when
                        ' it is over 2. For example, 7 points give 3 - 1 = 2, and 4 points give 2.
                        ' Other routes keep index 0.
                        PointsPerSection = SRS.SRSPoints.Count \ 2
                        If PointsPerSection > 2 Then
                            PointsPerSection -= 1
                        End If
                    End If
                End If

                For I = 0 To SRS.SRSPoints.Count - 1
                    SRSPoint = SRS.SRSPoints(I)
                    Positions.Add(SRSPoint.Position)
                Next

                For I As Integer = 0 To SRS.SRSPoints.Count - 1
                    SRSPoint = SRS.SRSPoints(I)

                    ValidDrawPoint = True
                    ' A point without a position leaves its PointsOnScreen slot at the default
                    ' (0,0). The segment loop skips it by checking positions, not screen points. A
                    ' point more than 1000 from the previously projected point is not reprojected,
                    ' so its slot repeats the previous screen point.
                    If SRSPoint.Position IsNot Nothing Then
                        'Make sure points to far away are not drawn...
                        If MapPoint IsNot Nothing Then
                            If (SRSPoint.Position.GCDistanceTo(MapPoint.Position)) > 1000 Then
                                ValidDrawPoint = False
                            End If
                        End If

                        If ValidDrawPoint Then
                            MapPoint = PPSData.FastroutingData.MapData.NewMapPoint(SRSPoint.Position)
                        End If

                        PointsOnScreen(CurrPoint) = New Point(MapPoint.x, MapPoint.y)
                    End If

                    CurrPoint += 1
                Next

                ' Organised tracks use their own line thickness; all other routes use
                ' srsLineThickness.
                lineThickness = If(SRS.IsMNPSTrack, srsOrgTrackLineThickness, srsLineThickness)
                If PPSData.FastroutingData.MapData.InsideMapArea(Positions) Then
                    CurrPoint = 0

                    ' Walks the pairs (i, i+1) up to the second-to-last point, so n points draw at
                    ' most n-1 segments.
                    Do Until CurrPoint >= PointsOnScreen.Length - 1
                        CurrentPointOnScreen = PointsOnScreen(CurrPoint + 1)
                        ValidDrawPoint = SRS.SRSPoints(CurrPoint).Position IsNot Nothing AndAlso SRS.SRSPoints(CurrPoint + 1).Position IsNot Nothing
                        If ValidDrawPoint Then
                            Using srsPen As New Pen(MapItem.Color, lineThickness)
                                g.DrawLine(srsPen, PointsOnScreen(CurrPoint), CurrentPointOnScreen)
                            End Using
                        End If
                        CurrPoint += 1
                    Loop

                    ' Labels go only on NAT tracks (except NAT NAR), PACOTS and AUSOTS tracks,
                    ' matched by prefix after ToUpper, so the match ignores case.
                    If SRS.IsMNPSTrack Then
                        'Draw also the MNPS and ORG track labels
                        If (SRS.Identifier.ToUpper.StartsWith("NAT") AndAlso (Not SRS.Identifier.ToUpper.StartsWith("NAT NAR"))) OrElse
                           SRS.Identifier.ToUpper.StartsWith("PACOTS") OrElse
                           SRS.Identifier.ToUpper.StartsWith("AUSOTS") Then

                            MapPoint = GetUniqueLabelMapPoint(SRS.SRSPoints(PointsPerSection).Position, SRS.Identifier)
                            Dim labelPoint As Point = New Point(MapPoint.x, MapPoint.y)

                            ' When FLOutOfRangeNAT is set, the label uses OppositeTrackLabelColor;
                            ' otherwise DrawLabel's default colour applies.
                            If FLOutOfRangeNAT Then
                                DrawLabel(labelPoint, SRS.Identifier, CInt(LabelFont.Size), True, False, New Point(0, -15), MapItems.Colors.OppositeTrackLabelColor)
                            Else
                                DrawLabel(labelPoint, SRS.Identifier, CInt(LabelFont.Size), True, False, New Point(0, -15))
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Shared flag read when organised-track labels are drawn. Being Shared, one setting applies to
    ''' every clsMap instance.
    ''' </summary>
    Public Shared Property FLOutOfRangeNAT As Boolean

    ''' <summary>
    ''' Draws only the first leg of a route (points 0 and 1) and a small filled triangle at point 1
    ''' as a direction marker. Organised tracks are skipped when LoadNAT is off. Steps records the
    ''' current drawing stage and is appended to the wrapped exception message.
    ''' </summary>
    Private Function DrawSRSArrow(MapItem As MapItems.clsMapItem) As Boolean
        Dim MapPoint As MapItems.clsMapPoint
        Dim SRS As clsSRSData
        Dim Positions(1) As Point
        Dim ActualPositions As New List(Of Navigation.clsPosition)
        Dim SRSPoint As clsSRSData.clsSRSPoint
        Dim ValidDrawPoint As Boolean
        Dim PointCount As Integer
        Dim Steps As String = ""

        Try
            If ViewHandler.DrawSRS Then

                SRS = DirectCast(MapItem.Item, clsSRSData)

                If SRS.SRSPoints Is Nothing Then
                    Exit Function
                End If

                If Not PPSData.FastroutingData.StartData.LoadNAT AndAlso SRS.IsMNPSTrack Then
                    Exit Function
                End If

                PointCount = SRS.SRSPoints.Count

                'Get the first point of the SRS
                SRSPoint = SRS.SRSPoints(0)

                ValidDrawPoint = True
                If SRSPoint.Position IsNot Nothing Then
                    'Make sure points to far away are not drawn...
                    If MapPoint IsNot Nothing Then
                        ' A point is reprojected only if it lies within 500 of the previously
                        ' projected point. A point without a position is left out of
                        ' ActualPositions, so the leg is then not drawn.
                        If (SRSPoint.Position.GCDistanceTo(MapPoint.Position)) > 500 Then
                            ValidDrawPoint = False
                        End If
                    End If

                    If ValidDrawPoint Then
                        MapPoint = PPSData.FastroutingData.MapData.NewMapPoint(SRSPoint.Position)
                    End If

                    Positions(0) = New Point(MapPoint.x, MapPoint.y)
                    ActualPositions.Add(SRSPoint.Position)
                End If

                SRSPoint = SRS.SRSPoints(1)

                ValidDrawPoint = True
                If SRSPoint.Position IsNot Nothing Then
                    'Make sure points to far away are not drawn...

                    If MapPoint IsNot Nothing Then
                        If (SRSPoint.Position.GCDistanceTo(MapPoint.Position)) > 500 Then
                            ValidDrawPoint = False
                        End If
                    End If

                    If ValidDrawPoint Then
                        MapPoint = PPSData.FastroutingData.MapData.NewMapPoint(SRSPoint.Position)
                    End If

                    Positions(1) = New Point(MapPoint.x, MapPoint.y)
                    ActualPositions.Add(SRSPoint.Position)
                End If

                ' The leg is drawn only when both points had positions and together they touch the
                ' map area.
                If ActualPositions.Count = 2 AndAlso PPSData.FastroutingData.MapData.InsideMapArea(ActualPositions) Then

                    Using arrowPen As New Pen(MapItem.Color, srsLineThickness)
                        g.DrawLine(arrowPen, Positions(0), Positions(1))
                    End Using

                    ' Draw arrow to indicate direction
                    ' Arrow is made of 2 lines (Arrow rotated 45 degrees)

                    Steps = "Using mx As New Drawing2D.Matrix"
                    Using mx As New Matrix()


                        Steps = "Translate " & Positions(1).X.ToString & ", " & Positions(1).Y.ToString
                        ' The matrix moves the origin to the leg's end point and rotates it by
                        ' GetAngle, so the triangle is built in local coordinates around (0,0).
                        mx.Translate(Positions(1).X, Positions(1).Y)

                        Steps = "Calling GetAngle"

                        Dim angle As Double = GetAngle(Positions(0), Positions(1))

                        Steps = "P(0) = " & Positions(0).ToString
                        Steps &= vbNewLine & "P(1) = " & Positions(1).ToString
                        Steps &= vbNewLine & "Type of a: " & angle.GetType.ToString
                        Steps &= vbNewLine & "mx.Rotate a = " & CInt(angle).ToString
                        mx.Rotate(CSng(angle))
                        Steps &= vbNewLine & "g.Transform = mx (after Rotate)"
                        g.Transform = mx

                        Dim abc(2) As Point

                        abc(0) = New Point(0, 0)
                        abc(1) = abc(0)
                        abc(2) = abc(0)

                        ' The triangle's base runs from (0,-4) to (0,4). Its tip is 6 units along
                        ' x, on the negative side when the leg runs leftward on screen and on the
                        ' positive side otherwise.
                        If Positions(1).X < Positions(0).X Then
                            Steps = "Offset"
                            abc(0).Offset(0, -4)
                            abc(1).Offset(-6, 0)
                            abc(2).Offset(0, 4)
                        Else
                            Steps = "Offset"
                            abc(0).Offset(0, -4)
                            abc(1).Offset(6, 0)
                            abc(2).Offset(0, 4)
                        End If


                        Steps = "FillPolygon"
                        Using arrowBrush As New SolidBrush(MapItem.Color)
                            g.FillPolygon(arrowBrush, abc)
                        End Using

                        Steps = "mx.Reset"
                        ' Resetting to identity and assigning it back to g keeps later drawing on
                        ' the same graphics from being translated or rotated.
                        mx.Reset()
                        Steps = "g.Transform = mx (after Reset)"
                        g.Transform = mx
                    End Using
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap" & vbNewLine & Steps, ex)
        End Try

    End Function

    ''' <summary>
    ''' Collects the distinct airway names from the items in DepDestNAVList, which
    ''' GetAwysFromNavItem returns as slash-separated strings. It then draws every airway in NavRepo
    ''' that ConnectedSegmentsExistInSet accepts for that name set. The airway count and elapsed
    ''' milliseconds are logged at debug level.
    ''' </summary>
    Private Sub DrawDepDestAWYFromSQL()
        Try
            Dim cyStr As New List(Of String)
            Dim airway As MapItems.clsMapItem
            Dim enrouteArwString As String
            Dim Time1 As DateTime = Now

            ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Drawing DepDestAWYs")

            For Each airway In PPSData.FastroutingData.DataLists.DepDestNAVList.Values
                enrouteArwString = GetAwysFromNavItem(airway)
                If enrouteArwString Is Nothing Then Continue For

                ' RemoveEmptyEntries drops empty names, and cyStr keeps only the first occurrence
                ' of each name. For example, "UL1/UM2" and "UM2" give UL1 and UM2.
                For Each awyName In enrouteArwString.Split("/".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    If awyName = "" Then Continue For
                    If Not cyStr.Contains(awyName) Then
                        cyStr.Add(awyName)
                    End If
                Next
            Next

            ' The filter result is turned into a list with ToList, so the count logged below
            ' matches the airways drawn.
            Dim airways = NavRepo.Airways.Where(Function(awy) ConnectedSegmentsExistInSet(awy, cyStr)).ToList
            airways.ForEach(AddressOf DoDrawAirway)
            ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Finished drawing " & airways.Count & " DepDestAWYs")
            ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Drawing DepDestAWYs finished: " & (Now - Time1).TotalMilliseconds.ToString)

        Catch ex As Exception
            Throw New Exception("Map - clsMAP", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Converts the database airway entity to clsAirWay and draws it, passing Nothing as the second
    ''' argument.
    ''' </summary>
    Private Sub DoDrawAirway(airway As SelnoTix.NavigationDatabase.Entity.EAirway)
        DrawAirWay(ConvertToAirwayItem(airway), Nothing)
    End Sub

    Private Function ConvertToAirwayItem(airway As SelnoTix.NavigationDatabase.Entity.EAirway) As clsAirWay
        Return NavigationDataHelper.ConvertToClsAirway(airway)
    End Function

    ''' <summary>
    ''' Returns False for every segment; the argument is not read.
    ''' </summary>
    Private Function GetAirwaySegmentIsWeekend(segment As SelnoTix.NavigationDatabase.Entity.EAirwaySegment) As Boolean

        Return False
    End Function

    ''' <summary>
    ''' Backwards segments count as closed; Forwards and any other direction count as open.
    ''' </summary>
    Private Function GetAirwaySegmentIsClosed(segment As SelnoTix.NavigationDatabase.Entity.EAirwaySegment) As Boolean
        If segment.Direction = SelnoTix.NavigationDatabase.Entity.EAirwaySegment.DirectionType.Backwards Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Only a two-character CruiseTable yields a value, its first character, so "AB" gives "A".
    ''' Null, empty or other lengths give an empty string.
    ''' </summary>
    Private Function GetAirwaySegmentDirection(segment As SelnoTix.NavigationDatabase.Entity.EAirwaySegment) As String
        If String.IsNullOrEmpty(segment.CruiseTable) Then
            Return ""
        ElseIf segment.CruiseTable.Length = 2 Then
            Return segment.CruiseTable.Substring(0, 1)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Maps Backwards to "B", Forwards to "F", and any other direction to an empty string.
    ''' </summary>
    Private Function GetAirwaySegmentOneway(segment As SelnoTix.NavigationDatabase.Entity.EAirwaySegment) As String
        If segment.Direction = SelnoTix.NavigationDatabase.Entity.EAirwaySegment.DirectionType.Backwards Then
            Return "B"
        ElseIf segment.Direction = SelnoTix.NavigationDatabase.Entity.EAirwaySegment.DirectionType.Forwards Then
            Return "F"
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Null or empty input counts as level 0 and reports success. A leading upper-case "FL" is
    ''' stripped, so "FL350" parses to 350. Other text, or a value outside the Short range, fails
    ''' and leaves 0 in the ByRef result.
    ''' </summary>
    Private Function TryGetFlightlevelAsInteger(flightlevelAsString As String, ByRef flightlevelAsInteger As Short) As Boolean
        If String.IsNullOrEmpty(flightlevelAsString) Then
            flightlevelAsInteger = 0
            Return True
        End If

        If flightlevelAsString.StartsWith("FL") Then
            flightlevelAsString = flightlevelAsString.Remove(0, 2)
        End If

        Return Short.TryParse(flightlevelAsString, flightlevelAsInteger)
    End Function


    ''' <summary>
    ''' Parameterless entry point that calls DrawAWYFromSQL with an empty string argument and wraps
    ''' any failure in the same way.
    ''' </summary>
    Public Sub DrawAWYFromSQL()
        Try
            DrawAWYFromSQL("")
        Catch ex As Exception
            Throw New Exception("Map - clsMAP", ex)
        End Try
    End Sub

End Class
