' Builds route legs on the map along a named airway or a stored route (SRS), and loads the user
' airport list and basic settings those routes depend on. Airway routing turns both end items into
' navigation points with GetPoint and finds an airway holding the target point. It walks the
' airway's segments from start to target, retrying once on the reversed airway, and
' DrawAirwayRouteItems then raises flight-level changes and draws a line per leg. SRS routing
' finds the stored route by id, by name or by its end items, then walks its points from the start
' item to the target, drawing lines with NewRouteLine. CreateRouteBySRS and GetMapItem force
' FastroutingData.Common.LoadAll to True while they run and restore the caller's value in Finally.
Option Explicit On

Imports SelnoTix.Domain.ASNAV
Imports SelnoTix.Legacy.Geometry
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.NavigationDatabase.Entity
Imports SelnoTix.NavigationDataManager
Imports ASErrorhandling
Imports ASInterfaces.Events
Imports PPSData

Partial Public Class clsMap
    Implements IDisposable

#Region "Variables"

#End Region

#Region "Initialize UserApts"

    ''' <summary>
    ''' Fills the shared user airport list on first use, then matches Icao case-insensitively
    ''' through ToUpper; returns Nothing when no Id matches. If the load yields no airports the list
    ''' stays empty, so the next call tries loading again.
    ''' </summary>
    Public Function GetUserApt(ByVal User As ASInterfaces.UserInterfaces.IUser, ByVal Icao As String) As clsMapItem
        Try
            If FastroutingData.DataLists.UserAptList.Count = 0 Then
                FastroutingData.DataLists.UserAptList = LoadUserApts(User)
            End If

            For Each item As clsMapItem In FastroutingData.DataLists.UserAptList
                If item.Id.ToUpper = Icao.ToUpper Then Return item
            Next
        Catch ex As Exception
            Throw New Exception("PPSData - clsSQLData", ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the user airport file only while the shared list is empty; a null or empty result
    ''' leaves the list as it was. The shared list itself is returned, so GetUserApt assigning it
    ''' back changes nothing.
    ''' </summary>
    Public Function LoadUserApts(ByVal User As ASInterfaces.UserInterfaces.IUser) As List(Of clsMapItem)
        Try
            Dim UserAptFile As New clsUserAptFile(User)
            If FastroutingData.DataLists.UserAptList.Count = 0 Then
                Dim UAptList = UserAptFile.Load
                If UAptList IsNot Nothing AndAlso UAptList.Count > 0 Then
                    FastroutingData.DataLists.UserAptList = UAptList
                End If
            End If
        Catch ex As Exception
            Throw New Exception("PPSData - clsSQLData", ex)
        End Try

        Return FastroutingData.DataLists.UserAptList
    End Function

#End Region

#Region "Load Basic Data"

    ''' <summary>
    ''' Raises Map_Action with the process text before and after loading, so listeners can show
    ''' progress around a slow load.
    ''' </summary>
    Public Sub LoadStam()
        Dim mapProc As MapProcess = New Map.MapProcess
        Try
            Dim stamFile As New clsStamFile(m_CurrentUser)
            mapProc.Start("Loading Basic Data")
            RaiseEvent Map_Action(mapProc.ToString)

            stamFile.Load()
            ' Views must be loaded before SetStamData, which writes DrawFIR onto
            ' ViewHandler.CurrentView.
            ViewHandler.Views = PPSData.ViewLoader.LoadViews()

            SetStamData(stamFile)

            mapProc.Stop("Basic Data loaded.")
            RaiseEvent Map_Action(mapProc.ToString)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies each setting read from the stam file into StartData and ViewHandler; any failure is
    ''' rethrown wrapped.
    ''' </summary>
    Private Sub SetStamData(ByVal stamFile As clsStamFile)
        Try
            ViewHandler.LoadGRIDMora = stamFile.LoadGRIDMora
            StartData.AvoidFIR = stamFile.AvoidFIR
            StartData.UseHomepath = stamFile.UseHomepath
            StartData.CreateInitDep = stamFile.CreateInitDep
            StartData.LoadTacanRoutes = stamFile.LoadTacanRoutes
            StartData.LoadFIR = stamFile.LoadFIR
            StartData.DrawFIR = stamFile.DrawFIR
            ' The current view takes DrawFIR from StartData, so this line has to stay after the
            ' assignment above it.
            ViewHandler.CurrentView.DrawFIR = StartData.DrawFIR
            StartData.ShowAirwayLabels = stamFile.ShowAirwayLabels
            StartData.ShowWaypointInfo = stamFile.ShowWaypointInfo
            StartData.DistCalcMethod = stamFile.DistCalcMethod
            StartData.GCRouteDistanceBuffer = stamFile.GCRouteDistanceBuffer
            StartData.MaxDepDestAirwayDist = stamFile.MaxDepDestAirwayDist
            StartData.LoadNAT = stamFile.LoadNAT
            StartData.CDR2Closed = stamFile.CDR2Closed
            StartData.AutorouteUseLowerAwysNearDest = stamFile.AutorouteUseLowerAwysNearDest
            StartData.AutorouteMaxRouteDistFactor = stamFile.AutorouteMaxRouteDistFactor
            StartData.AutorouteMaxCourseDiff = stamFile.AutorouteMaxCourseDiff
            StartData.AutorouteStarArrDist = stamFile.AutorouteStarArrDist
            StartData.AutorouteArrDist = stamFile.AutorouteArrDist
            StartData.NewStoredRoutes = stamFile.NewStoredRoutes
        Catch ex As Exception
            Throw New Exception("PPSData - clsStamData", ex)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' LoadStartup runs only when departure or destination is missing, and the great circle is
    ''' drawn only when both exist with non-empty Ids.
    ''' </summary>
    Public Sub CreateStartup()
        Try
            If StartData.ADEP Is Nothing OrElse StartData.DEST Is Nothing Then
                LoadStartup()
            End If
            If StartData.ADEP IsNot Nothing AndAlso StartData.DEST IsNot Nothing AndAlso StartData.ADEP.Id <> "" AndAlso StartData.DEST.Id <> "" Then
                CreateGreatCircle()
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Both end items sit at CurrentPos, named "Start" and "End". The main overload compares these
    ''' names case-insensitively, so the walk starts at the first segment and runs to the airway's
    ''' end. A string that CBool cannot convert raises an exception, which is wrapped like the
    ''' others.
    ''' </summary>
    Public Overloads Sub CreateRouteByName(ByVal Objects As PPSData.clsRouteObjects, ByVal AWYName As String, ByVal PerformDistanceCalculation As String)
        Try
            Dim FromPoint As New clsMapItem(CurrentPos)
            FromPoint.Id = "Start"
            Dim ToPoint As New clsMapItem(CurrentPos)
            ToPoint.Id = "End"

            CreateRouteByName(Objects, AWYName, FromPoint, ToPoint, CBool(PerformDistanceCalculation))
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Passes False for bypassChk and leaves all other arguments unchanged.
    ''' </summary>
    Public Overloads Sub CreateRouteByName(ByVal Objects As clsRouteObjects, ByVal AWYName As String, ByVal FromPoint As clsMapItem, ByVal ToPoint As clsMapItem, ByVal PerformDistanceCalculation As Boolean)
        Try
            CreateRouteByName(Objects, AWYName, FromPoint, ToPoint, False, PerformDistanceCalculation)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Makes at most two passes: first the airway found with FindAWYWithPoint at flight level 0,
    ''' then, if the start point was found but the target was not, the reversed airway. Items are
    ''' collected from the segment matching the start point up to the one whose PtId matches the
    ''' target.
    ''' </summary>
    Public Overloads Sub CreateRouteByName(ByVal objects As PPSData.clsRouteObjects, ByVal airwayIdentifier As String, ByVal fromItem As SelnoTix.Legacy.MapItems.clsMapItem, ByVal toItem As SelnoTix.Legacy.MapItems.clsMapItem, ByVal bypassChk As Boolean, ByVal performDistanceCalculation As Boolean)
        Dim checkReversedAirway = False
        Dim routeItems As List(Of SelnoTix.Legacy.MapItems.clsMapItem) = New List(Of SelnoTix.Legacy.MapItems.clsMapItem)
        Dim cruiseTable As String = ""

        Try

            Do
                Dim fromPoint = GetPoint(fromItem)
                Dim toPoint = GetPoint(toItem)

                Dim airway As SelnoTix.Legacy.NavItems.clsAirWay = Nothing
                If checkReversedAirway Then
                    airway = FindReverseAWYWithPoint(airwayIdentifier, toPoint, StartData.LoadTacanRoutes)
                Else
                    airway = FindAWYWithPoint(airwayIdentifier, toPoint, 0, StartData.LoadTacanRoutes)
                End If

                ' With no airway found in this direction nothing is drawn. On the second pass,
                ' nothing from the first pass is drawn either.
                If airway Is Nothing Then Return

                Dim toItemFound = False
                Dim fromItemFound = False

                For Each awySegment In airway.AwySegments

                    Dim mapitem As clsMapItem = Nothing

                    If fromPoint.Identifier.ToLower() = "start" OrElse ((Not fromItemFound) AndAlso awySegment.MatchesPoint(fromPoint)) Then
                        fromItemFound = True
                    End If

                    If fromItemFound Then
                        mapitem = GetRouteItem(awySegment)
                        If mapitem IsNot Nothing Then

                            ' A segment without a cruise table inherits the last non-empty one.
                            ' Tables "E", "", "W" on three segments give the items "E", "E", "W".
                            If mapitem.CurrentCruiseTable <> "" Then cruiseTable = mapitem.CurrentCruiseTable
                            mapitem.CurrentCruiseTable = cruiseTable

                            routeItems.Add(mapitem)
                        End If
                    End If

                    ' An "end" target never stops the loop, so collection runs to the last segment
                    ' or to a one-way stop.
                    If toPoint.Identifier.ToLower() = "end" Then
                        toItemFound = True
                    ElseIf fromItemFound AndAlso awySegment.PtId.ToLowerInvariant() = toPoint.Identifier.ToLowerInvariant() Then
                        toItemFound = True
                        Exit For
                    End If

                    ' A segment marked "B" or "X" ends the walk once the start point has been
                    ' found; segments after it are not collected.
                    If awySegment.OneWay = "B" OrElse awySegment.OneWay = "X" Then
                        If fromItemFound Then
                            Exit For
                        Else
                            fromItemFound = False
                        End If
                    End If
                Next

                ' Draws only when both ends were matched. A start match without the target on the
                ' forward pass triggers the reversed retry, and any other result ends without
                ' drawing.
                If fromItemFound AndAlso toItemFound Then
                    DrawAirwayRouteItems(routeItems, toItem, objects, performDistanceCalculation)

                    Exit Do
                ElseIf fromItemFound AndAlso Not checkReversedAirway AndAlso Not toItemFound Then
                    ' routeItems lives outside the loop, so the forward pass's items must be
                    ' dropped before the reversed walk refills it.
                    routeItems.Clear()
                    checkReversedAirway = True
                    fromItemFound = False
                Else
                    Exit Do
                End If
            Loop

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The first item only sets the start position; each later item draws a line from the previous
    ''' item's position. The cruise table check runs before drawing, so a flight-level change is
    ''' raised ahead of the leg that needs it.
    ''' </summary>
    Private Sub DrawAirwayRouteItems(ByVal routeItems As List(Of clsMapItem), ByVal toItem As clsMapItem, ByVal objects As clsRouteObjects, ByVal performDistanceCalculation As Boolean)
        If routeItems Is Nothing Then Return
        Dim FromPoint As clsPosition = Nothing
        Dim toPoint = GetPoint(toItem)

        For Each item In routeItems
            ' After a change CruiseTableHandler holds the item's table, so later items with the
            ' same table skip DoCheckCruiseTables.
            If item.CurrentCruiseTable <> "" AndAlso item.CurrentCruiseTable <> CruiseTableHandler.CurrentCruiseTable Then
                DoCheckCruiseTables(item)
                If item.ChangeFL Then
                    CruiseTableHandler.CruiseTableChanged = True
                    CruiseTableHandler.CurrentCruiseTable = item.CurrentCruiseTable
                    RaiseEvent Map_ChangeFL(item.Flightlevel, True, False, False)
                End If
            End If

            If FromPoint IsNot Nothing Then
                If item.Id = toPoint.Identifier Then
                    ' For a star target, an item at the same position as the star's resolved first
                    ' point ends on that point with the airway line colour instead of on the item.
                    If toItem.Type = MapItemType.XCHAR Then
                        If item.Position.CompareTo(toPoint.Position) Then
                            NewRouteLine(objects, FromPoint, toPoint, Colors.RouteLineAWYColor, True, performDistanceCalculation)
                        Else
                            NewRouteLine(objects, FromPoint, item, performDistanceCalculation)
                        End If
                    Else
                        NewRouteLine(objects, FromPoint, item, performDistanceCalculation)
                    End If
                Else
                    NewRouteLine(objects, FromPoint, item, performDistanceCalculation)
                End If
            End If
            FromPoint = item.Position
        Next

    End Sub

    ''' <summary>
    ''' Prefers the database navaid by NAVId, then the closest navaid with the segment's name and
    ''' position. When neither is found it falls back to a bare item at the segment position. The
    ''' result then takes the current flight levels and the segment's own cruise table, which
    ''' CreateRouteByName may overwrite.
    ''' </summary>
    Private Function GetRouteItem(ByVal airwaySegment As clsAirWaySegment) As clsMapItem
        If airwaySegment Is Nothing Then Return Nothing
        Dim item As clsMapItem
        If airwaySegment.NAVId > 0 Then
            item = LoadNAVFromSQL(airwaySegment.NAVId, False)
        Else
            item = FindClosestNAV(airwaySegment.PtId, airwaySegment.Position, False)
        End If

        If item Is Nothing Then
            item = New clsMapItem(airwaySegment.Position)
            item.Id = airwaySegment.PtId
        End If

        item.Flightlevel = StartData.FlightLevel
        item.ATCFlightlevel = StartData.ATCFlightLevel
        item.CurrentCruiseTable = airwaySegment.CruiseTable

        Return item
    End Function

    ''' <summary>
    ''' A star item is first resolved to its first point through GetMapItem. A positive Number is
    ''' looked up by scanning every waypoint; when the item has no position and the lookup fails,
    ''' the result is Nothing. Otherwise a new EPoint is built from the item, with FIR, nation,
    ''' variation and frequency filled only for navaid items.
    ''' </summary>
    Private Function GetPoint(ByVal mapItem As clsMapItem) As SelnoTix.NavigationDatabase.Interfaces.IPoint
        If mapItem Is Nothing Then Return Nothing
        Dim clsMapPoint As clsMapItem = Nothing
        If mapItem.Type = MapItemType.XCHAR Then
            clsMapPoint = GetMapItem(mapItem)
        Else
            clsMapPoint = mapItem
        End If

        If clsMapPoint Is Nothing Then Return Nothing

        Dim point As SelnoTix.NavigationDatabase.Interfaces.IPoint = Nothing
        If clsMapPoint.Number > 0 Then
            point = NAVDataHelperInstance.GetAllWaypoints(True, True, Nothing).Where(Function(p) p.PointId = clsMapPoint.Number).FirstOrDefault()
            If point IsNot Nothing Then Return point
        End If

        If clsMapPoint.Position Is Nothing Then Return point

        Dim fir = String.Empty, nation = String.Empty, var = String.Empty, freq = String.Empty

        If TypeOf clsMapPoint.Item Is SelnoTix.Legacy.NavItems.clsNAVItem Then
            Dim navItem = DirectCast(clsMapPoint.Item, SelnoTix.Legacy.NavItems.clsNAVItem)
            fir = navItem.FIR
            ' The nation field is given the same value as FIR.
            nation = fir
            var = navItem.Var.ToString()
            ' The invariant culture keeps the frequency's decimal separator the same on every
            ' locale.
            freq = navItem.Freq.ToString(System.Globalization.CultureInfo.InvariantCulture)
        End If

        point = New SelnoTix.NavigationDatabase.Entity.EPoint(clsMapPoint.Number, clsMapPoint.Position.Latitude, clsMapPoint.Position.Longitude, fir, nation, clsMapPoint.Id, clsMapPoint.Icao, var, freq, clsMapPoint.Name)

        Return point
    End Function

    ''' <summary>
    ''' Looks the navaid up by positive Number. A user-defined waypoint not found that way is
    ''' searched among the current account's user waypoints by ID, and the result is Nothing when
    ''' neither search matches.
    ''' </summary>
    Private Function GetPoint(ByVal navItem As SelnoTix.Legacy.NavItems.clsNAVItem) As SelnoTix.NavigationDatabase.Interfaces.IPoint
        If navItem Is Nothing Then Return Nothing

        Dim point As SelnoTix.NavigationDatabase.Interfaces.IPoint = Nothing
        If navItem.Number > 0 Then
            point = NavigationDataHelperInstance.GetAllWaypoints(True).Where(Function(p) p.PointId = navItem.Number).FirstOrDefault()
        End If

        If point Is Nothing AndAlso TypeOf navItem Is SelnoTix.Legacy.NavItems.clsUDWP Then
            If NavigationDataHelperInstance.UserdefinedWaypoints.ContainsKey(StartData.CurrentUser.CurrentAccount.ICAO_ID) Then
                point = NavigationDataHelperInstance.UserdefinedWaypoints(StartData.CurrentUser.CurrentAccount.ICAO_ID). _
                    Where(Function(w) w.ID = navItem.ID).FirstOrDefault()
            End If
        End If

        Return point
    End Function

    ''' <summary>
    ''' Delegates entirely to the navigation data helper.
    ''' </summary>
    Public Function FindAirway(ByVal airwayIdentifier As String, ByVal flightlevel As Integer, ByVal useTacanRoutes As Boolean) As SelnoTix.Legacy.NavItems.clsAirWay
        Return NavigationDataHelperInstance.FindAirway(airwayIdentifier, flightlevel, useTacanRoutes)
    End Function

    ''' <summary>
    ''' No match returns Nothing and a single match is returned as is. When there are several, the
    ''' one closest to the planned departure and destination wins.
    ''' </summary>
    Public Function FindAWYWithPoint(ByVal airwayIdentifier As String, ByVal point As SelnoTix.NavigationDatabase.Interfaces.IPoint, ByVal flightlevel As Integer, ByVal useTacanRoutes As Boolean) As clsAirWay
        Dim airways = NavigationDataHelperInstance.FindAirwaysWithPoint(airwayIdentifier, point, flightlevel, useTacanRoutes)
        If Not airways.Any() Then Return Nothing
        If airways.Count = 1 Then Return airways.First()

        Return FindClosestAirway(airways)
    End Function

    ''' <summary>
    ''' Without departure or destination there is nothing to measure, so the first airway wins.
    ''' Otherwise -1 marks that no distance is held yet, and the strict less-than keeps the earliest
    ''' airway on ties: distances 420, 380, 380 pick the second airway.
    ''' </summary>
    Private Function FindClosestAirway(ByVal airways As List(Of clsAirWay)) As clsAirWay
        If airways Is Nothing OrElse Not airways.Any() Then Return Nothing
        If StartData.ADEP Is Nothing OrElse StartData.DEST Is Nothing Then Return airways.First()

        Dim minDistance As Double = -1
        Dim minDistanceAirway As clsAirWay = Nothing
        For Each airway In airways
            Dim distance = CalculateAirwayViaDistance(StartData.ADEP, StartData.DEST, airway)
            If minDistance < 0 OrElse distance < minDistance Then
                minDistanceAirway = airway
                minDistance = distance
            End If
        Next
        Return minDistanceAirway
    End Function

    ''' <summary>
    ''' Sums great-circle distances from departure through each segment position in order, then to
    ''' destination; segments without a position are skipped. Missing input returns 0, which scores
    ''' lower than any real path in FindClosestAirway.
    ''' </summary>
    Private Function CalculateAirwayViaDistance(ByVal departureAirport As clsAPT, ByVal destinationAirport As clsAPT, ByVal airway As clsAirWay) As Double
        If departureAirport Is Nothing OrElse departureAirport.Position Is Nothing OrElse _
            destinationAirport Is Nothing OrElse destinationAirport.Position Is Nothing OrElse _
            airway Is Nothing OrElse airway.AwySegments Is Nothing OrElse Not airway.AwySegments.Any() Then _
            Return 0
        Dim totalDistance As Double = 0
        Dim previousPosition = departureAirport.Position
        For Each airwaySegment In airway.AwySegments
            If airwaySegment Is Nothing OrElse airwaySegment.Position Is Nothing Then Continue For
            totalDistance += previousPosition.GCDistanceTo(airwaySegment.Position)
            previousPosition = airwaySegment.Position
        Next
        totalDistance += previousPosition.GCDistanceTo(destinationAirport.Position)
        Return totalDistance
    End Function

    ''' <summary>
    ''' Unlike the forward search, which passes 0, this search uses the current StartData flight
    ''' level.
    ''' </summary>
    Public Function FindReverseAWYWithPoint(ByVal airwayIdentifier As String, ByVal point As SelnoTix.NavigationDatabase.Interfaces.IPoint, ByVal loadTacanRoutes As Boolean) As clsAirWay
        Return NavigationDataHelperInstance.FindReverseAirwayWithPoint(airwayIdentifier, point, StartData.FlightLevel, loadTacanRoutes)
    End Function

    ''' <summary>
    ''' Resolves the stored route by its numeric id, then draws it with the main overload.
    ''' </summary>
    Public Overloads Sub CreateRouteBySRS(ByVal objects As PPSData.clsRouteObjects, ByVal srsId As Integer, ByVal fromItem As clsMapItem, ByVal toItem As clsMapItem, ByVal performDistanceCalculation As Boolean)
        Try
            Dim SRSData As clsSRSData = FindSRSInSRSList(srsId)
            CreateRouteBySRS(objects, SRSData, fromItem, toItem, performDistanceCalculation)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The target goes through GetMapItem first, so a star target is matched on its first point
    ''' when looking up the named route.
    ''' </summary>
    Public Overloads Sub CreateRouteByNamedSRS(ByVal objects As PPSData.clsRouteObjects, ByVal srsIdentifier As String, ByVal fromItem As SelnoTix.Legacy.MapItems.clsMapItem, ByVal toItem As SelnoTix.Legacy.MapItems.clsMapItem, ByVal performDistanceCalculation As Boolean)
        Try
            If String.IsNullOrEmpty(srsIdentifier) Then
                CreateRouteBySRS(objects, fromItem, toItem, performDistanceCalculation)
            End If

            Dim mapItem = GetMapItem(toItem)
            Dim SRSData As clsSRSData = FindSRSInSRSList(srsIdentifier, fromItem, mapItem)
            CreateRouteBySRS(objects, SRSData, fromItem, toItem, performDistanceCalculation)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the stored route from the start item and the resolved target alone.
    ''' </summary>
    Public Overloads Sub CreateRouteBySRS(ByVal objects As PPSData.clsRouteObjects, ByVal fromItem As clsMapItem, ByVal toItem As clsMapItem, ByVal performDistanceCalculation As Boolean)
        Try
            Dim ToNAV As clsMapItem = GetMapItem(toItem)
            Dim SRSData As clsSRSData = FindSRSInSRSList(fromItem, ToNAV)
            CreateRouteBySRS(objects, SRSData, fromItem, toItem, performDistanceCalculation)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' LoadAll is saved before the Try so that Finally restores it even after the early Return.
    ''' Drawing turns on at the point whose ID equals fromItem.Id and turns off after the point
    ''' matching the target, which is still drawn. For points A to E with start B and target D: B
    ''' only sets the position, lines B–C and C–D are drawn, and A and E are skipped.
    ''' </summary>
    Public Overloads Sub CreateRouteBySRS(ByVal objects As PPSData.clsRouteObjects, ByVal srsData As clsSRSData, ByVal fromItem As clsMapItem, ByVal toItem As clsMapItem, ByVal PerformDistanceCalculation As Boolean)
        Dim LoadAll As Boolean = FastroutingData.Common.LoadAll
        Try
            FastroutingData.Common.LoadAll = True
            If srsData Is Nothing OrElse fromItem Is Nothing Then Return

            Dim ToNAV As clsMapItem = GetMapItem(toItem)

            Dim FromPoint As clsPosition = Nothing
            Dim ToPoint As clsPosition = Nothing
            Dim Draw As Boolean

            For Each srsPoint In srsData.SRSPoints
                If srsPoint IsNot Nothing Then
                    If srsPoint.ID = fromItem.Id Then
                        Draw = True
                    End If

                    If Draw Then
                        If ToPoint IsNot Nothing Then
                            FromPoint = ToPoint
                        End If

                        ' The position advances even if the navaid below cannot be resolved, so
                        ' the next line starts from the unresolved point.
                        ToPoint = srsPoint.Position

                        Dim navItem As clsMapItem = Nothing
                        If srsPoint.Point IsNot Nothing AndAlso srsPoint.Point.PointId > 0 Then
                            navItem = LoadNAVFromSQL(srsPoint.Point.PointId, False)
                        Else
                            navItem = FindClosestNAV(srsPoint.ID, ToPoint, False)

                        End If

                        ' A point with no navaid whose ID parses as a coordinate string becomes a
                        ' bare item at that position.
                        If navItem Is Nothing AndAlso clsPosition.IsPosition(srsPoint.ID) Then
                            Dim tmpPos = clsPosition.GetPositionFromString(srsPoint.ID)
                            If tmpPos IsNot Nothing Then
                                navItem = New clsMapItem(tmpPos)
                                navItem.Id = srsPoint.ID
                            End If
                        End If

                        If FromPoint IsNot Nothing AndAlso navItem IsNot Nothing Then
                            ' The last leg ends on the caller's target item instead of the
                            ' resolved navaid, for example the star itself.
                            If navItem.Id = ToNAV.Id Then navItem = toItem
                            NewRouteLine(objects, FromPoint, navItem, PerformDistanceCalculation)
                        End If
                        GreenSRS = False
                    End If

                    If srsPoint.ID = ToNAV.Id Then Draw = False
                End If
            Next


        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        Finally
            FastroutingData.Common.LoadAll = LoadAll
        End Try

    End Sub

    ''' <summary>
    ''' Only star items are resolved, to their STAR's first point: by database number when positive,
    ''' else by nearest navaid with that name and position. Other items are returned unchanged, and
    ''' Nothing gives Nothing. LoadAll is forced to True during the lookup and restored afterwards.
    ''' </summary>
    Private Function GetMapItem(ByVal mapItem As clsMapItem)
        Dim clsMapPoint As clsMapItem = Nothing
        Dim LoadAll As Boolean = FastroutingData.Common.LoadAll
        Try
            FastroutingData.Common.LoadAll = True
            If mapItem Is Nothing Then Return clsMapPoint

            If mapItem.Type = MapItemType.XCHAR Then
                Dim starPoint = DirectCast(mapItem.Item, clsStarData).FirstPoint
                If starPoint.NAVNumber > 0 Then
                    clsMapPoint = LoadNAVFromSQL(starPoint.NAVNumber, False)
                Else
                    clsMapPoint = FindClosestNAV(starPoint.ID, starPoint.Position, True)
                End If
            Else
                clsMapPoint = mapItem
            End If


        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        Finally
            FastroutingData.Common.LoadAll = LoadAll
        End Try
        Return clsMapPoint
    End Function

End Class
