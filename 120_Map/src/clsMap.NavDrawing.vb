' Draws navigation aids onto the map as part of clsMap. DrawNAVFromSQL first fills DepDestNAVList
' from the departure and destination procedures. It then walks each NavRepo collection, turns
' every entity into a clsMapItem through a DoDraw helper and passes it to DrawNAV. The
' type-specific Draw functions follow one pattern: check a ViewHandler visibility switch, set the
' item colour, get a shape from GetMapShape, draw a label when ShowLabelsForNAVItem allows it, and
' return DrawMapShape's result. Errors are rethrown as a new Exception carrying the original as
' InnerException.
#Region "Imports"

Imports System.Data.SqlClient

Imports ASInterfaces
Imports ASInterfaces.UserInterfaces
Imports SelnoTix.Domain.ASNAV
Imports SelnoTix.Utility.ASErrorHandling
Imports SelnoTix.NavigationDatabase.Entity
Imports SelnoTix.NavigationDatabase.Interfaces
Imports SelnoTix.NavigationDataManager.ExtensionMethods
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.NavItems
Imports PPSData
Imports System.Linq
Imports System.Drawing

#End Region

Partial Public Class clsMap

#Region "Declarations"

#End Region

#Region "Draw Functions"

#Region "Draw NAV"
#Region "Draw NAV From Databsae"
    ''' <summary>
    ''' Fills DepDestNAVList before any navaid is passed to DrawNAV, then draws five collections in
    ''' a fixed order: NDBs, terminal NDBs, waypoints, VHF navaids, terminal VHF navaids. Any
    ''' failure aborts the remaining collections.
    ''' </summary>
    Private Sub DrawNAVFromSQL(ByVal RouteObjects As clsRouteObjects)
        Try

            ' Taken once so the final log line and the Map_Action event can both report total
            ' elapsed milliseconds.
            Dim StartTimer As DateTime = DateTime.Now
            ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Drawing NAVaids")

            RaiseEvent Map_Action("Drawing NAVaids")

            ''ADD DEP AND DEST NAV ITEMS TO DepDestNAVList
            AddDepDestItems()

            ' ToList takes a snapshot of the dictionary values before ForEach runs; Nothing
            ' entries are skipped inside the DoDraw helpers.
            NavRepo.NDBNavaids.Values.ToList.ForEach(Sub(navaid) DoDrawNDBNavaid(RouteObjects, navaid))
            ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Finished drawing " & NavRepo.NDBNavaids.Count & " NDBNavaids")

            NavRepo.TerminalNDBNavaids.Values.ToList.ForEach(Sub(navaid) DoDrawTerminalNDBNavaid(RouteObjects, navaid))
            ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Finished drawing " & NavRepo.TerminalNDBNavaids.Count & " Terminal NDBNavaids")

            ' VFR waypoints are filtered out, but the logged count is of the whole Waypoints
            ' dictionary, including the skipped ones.
            NavRepo.Waypoints.Values.Where(Function(w) Not w.IsVFRWaypoint()).ToList.ForEach(Sub(waypoint) DoDrawWaypoint(RouteObjects, waypoint))
            ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Finished drawing " & NavRepo.Waypoints.Count & " Waypoints")

            ' Only enroute VHF types are drawn here; terminal VHF navaids come from their own
            ' collection below. The logged count again covers all VHFNavaids.
            NavRepo.VHFNavaids.Values.Where(Function(v) v.IsEnrouteVHFType).ToList.ForEach(Sub(navaid) DoDrawVHFNavaid(RouteObjects, navaid))
            ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Finished drawing " & NavRepo.VHFNavaids.Count & " VHFNavaids")

            NavRepo.TerminalVHFNavaids.Values.ToList.ForEach(Sub(navaid) DoDrawTerminalVHFNavaid(RouteObjects, navaid))
            ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Finished drawing " & NavRepo.TerminalVHFNavaids.Count & " Terminal VHFNavaids")

            ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Drawing NAVaids finished: " & (DateTime.Now - StartTimer).TotalMilliseconds.ToString)
            RaiseEvent Map_Action("Drawing NAVaids finished: " & (DateTime.Now - StartTimer).TotalMilliseconds.ToString)

        Catch ex As Exception
            ' Wrapping keeps the original exception and stack as InnerException.
            Throw New Exception("Map - clsMAP", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Runs three identical passes: SIDs of the departure airport, STARs of the destination, and
    ''' arrival points of the destination. Each enroute point is matched by identifier against the
    ''' full waypoint list, and every match not yet present is converted to a map item and added.
    ''' The waypoint list is fetched again for every point.
    ''' </summary>
    Private Sub AddDepDestItems()
        ' Procedures that are Nothing or have no EnroutePoints are removed here, so the inner loop
        ' only has to guard the individual point.
        Dim depSidStars = NavigationDataHelper.Instance(FastroutingData.StartData.NAVDataSet).GetSIDsForAirport(FastroutingData.StartData.ADEP.Id).Where(Function(s) s IsNot Nothing AndAlso s.EnroutePoints IsNot Nothing).ToList
        For Each sid In depSidStars
            For Each point In sid.EnroutePoints
                If point?.Point IsNot Nothing Then
                    ' FirstOrDefault yields Nothing when no waypoint carries this identifier. When
                    ' several share it, the first in list order wins.
                    Dim nav = NavigationDataHelper.Instance(FastroutingData.StartData.NAVDataSet).GetAllWaypoints(True, False, Nothing).FirstOrDefault(Function(x) point.Point IsNot Nothing AndAlso x.Identifier = point.Point.Identifier)
                    ' Duplicate check by identifier. For example, a fix listed in both a SID and a
                    ' STAR is added only by the SID pass; the STAR pass skips it.
                    If nav IsNot Nothing AndAlso Not FastroutingData.DataLists.DepDestNAVList.ContainsKey(nav.Identifier) Then

                        Dim mapItem As clsMapItem = NavigationDataHelper.Instance(FastroutingData.StartData.NAVDataSet).ConvertToMapItem(nav, False)
                        ' ConvertToMapItem may return Nothing, and such points are silently left
                        ' out.
                        If mapItem IsNot Nothing Then
                            FastroutingData.DataLists.DepDestNAVList.Add(mapItem.Id, mapItem)
                        End If
                    End If
                End If
            Next
        Next
        ' Second pass, over the STARs of the destination airport; the loop variable keeps the name
        ' sid.
        Dim destArrs = NavigationDataHelper.Instance(FastroutingData.StartData.NAVDataSet).GetSTARsForAirport(FastroutingData.StartData.DEST.Id).Where(Function(s) s IsNot Nothing AndAlso s.EnroutePoints IsNot Nothing).ToList
        For Each sid In destArrs
            For Each point In sid.EnroutePoints
                If point?.Point IsNot Nothing Then
                    Dim nav = NavigationDataHelper.Instance(FastroutingData.StartData.NAVDataSet).GetAllWaypoints(True, False, Nothing).FirstOrDefault(Function(x) point.Point IsNot Nothing AndAlso x.Identifier = point.Point.Identifier)
                    If nav IsNot Nothing AndAlso Not FastroutingData.DataLists.DepDestNAVList.ContainsKey(nav.Identifier) Then

                        Dim mapItem As clsMapItem = NavigationDataHelper.Instance(FastroutingData.StartData.NAVDataSet).ConvertToMapItem(nav, False)
                        If mapItem IsNot Nothing Then
                            FastroutingData.DataLists.DepDestNAVList.Add(mapItem.Id, mapItem)
                        End If
                    End If
                End If
            Next
        Next
        ' Third pass, over the arrival points of the destination airport.
        Dim arrPoints = NavigationDataHelper.Instance(FastroutingData.StartData.NAVDataSet).GetArrPointsForAirport(FastroutingData.StartData.DEST.Id).Where(Function(s) s IsNot Nothing AndAlso s.EnroutePoints IsNot Nothing).ToList
        For Each arr In arrPoints
            For Each point In arr.EnroutePoints
                If point?.Point IsNot Nothing Then
                    Dim nav = NavigationDataHelper.Instance(FastroutingData.StartData.NAVDataSet).GetAllWaypoints(True, False, Nothing).FirstOrDefault(Function(x) point.Point IsNot Nothing AndAlso x.Identifier = point.Point.Identifier)
                    If nav IsNot Nothing AndAlso Not FastroutingData.DataLists.DepDestNAVList.ContainsKey(nav.Identifier) Then

                        Dim mapItem As clsMapItem = NavigationDataHelper.Instance(FastroutingData.StartData.NAVDataSet).ConvertToMapItem(nav, False)
                        If mapItem IsNot Nothing Then
                            FastroutingData.DataLists.DepDestNAVList.Add(mapItem.Id, mapItem)
                        End If
                    End If
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Passes Nothing as RouteObjects, so DrawNAV gets no route context for terminal points.
    ''' </summary>
    Private Sub DoDrawTerminalPoint(ByVal navaid As ETerminalPoint)
        If navaid IsNot Nothing Then
            Dim convertedNav = NAVDataHelperInstance.ConvertToMapItem(navaid, False)
            DrawNAV(Nothing, convertedNav)
        End If
    End Sub
    ''' <summary>
    ''' Each DoDraw helper ignores Nothing, converts the entity with a terminal flag, and hands the
    ''' item to DrawNAV. The flag is False for enroute collections and True for the terminal ones.
    ''' </summary>
    Private Sub DoDrawNDBNavaid(ByVal RouteObjects As clsRouteObjects, ByVal navaid As ENDBNavaid)
        If navaid IsNot Nothing Then
            Dim convertedNav = NAVDataHelperInstance.ConvertToMapItem(navaid, False)
            DrawNAV(RouteObjects, convertedNav)
        End If
    End Sub
    ''' <summary>
    ''' The True flag marks the item as terminal, which selects DrawTerminalNDB instead of DrawNDB
    ''' as its visibility switch in DrawNDB.
    ''' </summary>
    Private Sub DoDrawTerminalNDBNavaid(ByVal RouteObjects As clsRouteObjects, ByVal navaid As ENDBNavaid)
        If navaid IsNot Nothing Then
            Dim convertedNav = NAVDataHelperInstance.ConvertToMapItem(navaid, True)
            DrawNAV(RouteObjects, convertedNav)
        End If
    End Sub
    Private Sub DoDrawVHFNavaid(ByVal RouteObjects As clsRouteObjects, ByVal navaid As EVHFNavaid)
        If navaid IsNot Nothing Then
            Dim convertedNav = NAVDataHelperInstance.ConvertToMapItem(navaid, False)
            DrawNAV(RouteObjects, convertedNav)
        End If
    End Sub
    Private Sub DoDrawTerminalVHFNavaid(ByVal RouteObjects As clsRouteObjects, ByVal navaid As EVHFNavaid)
        If navaid IsNot Nothing Then
            Dim convertedNav = NAVDataHelperInstance.ConvertToMapItem(navaid, True)
            DrawNAV(RouteObjects, convertedNav)
        End If
    End Sub
    Private Sub DoDrawWaypoint(ByVal RouteObjects As clsRouteObjects, ByVal waypoint As EWaypoint)
        If waypoint IsNot Nothing Then
            Dim convertedNav = NAVDataHelperInstance.ConvertToMapItem(waypoint, False)
            DrawNAV(RouteObjects, convertedNav)
        End If
    End Sub
#End Region
#Region "Draw NDB Navaid"
    ''' <summary>
    ''' Terminal and enroute NDBs have separate visibility switches. A hidden item returns True, so
    ''' it counts as handled though nothing is drawn.
    ''' </summary>
    Private Function DrawNDB(ByVal RouteObjects As clsRouteObjects, ByVal MapItem As clsMapItem) As Boolean

        Try
            If MapItem.IsTerminal AndAlso Not ViewHandler.DrawTerminalNDB Then Return True
            If Not MapItem.IsTerminal AndAlso Not ViewHandler.DrawNDB Then Return True

            ' The colour is set on the item before GetMapShape builds the shape from it.
            MapItem.Color = Colors.NDBColor

            Dim MapShape As clsMapShape = FastroutingData.NAVData.Instance(FastroutingData.StartData.NAVDataSet).GetMapShape(MapItem)

            If ShowLabelsForNAVItem(RouteObjects, MapItem) Then DrawNAVLabel(MapShape)
            Return DrawMapShape(MapShape)

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function
#End Region
#End Region
#Region "Draw NAV"

    ''' <summary>
    ''' When RVSM is hidden, Exit Function returns the Boolean default False, unlike DrawNDB and
    ''' DrawVOR, which return True.
    ''' </summary>
    Private Function DrawRVSM(ByVal RouteObjects As clsRouteObjects, ByVal MapItem As clsMapItem) As Boolean
        Try
            If Not ViewHandler.DrawRVSM Then Exit Function

            MapItem.Color = Colors.RVSMColor

            Dim MapShape As clsMapShape = FastroutingData.NAVData.Instance(FastroutingData.StartData.NAVDataSet).GetMapShape(MapItem)

            If ShowLabelsForNAVItem(RouteObjects, MapItem) Then DrawNAVLabel(MapShape)
            Return DrawMapShape(MapShape)

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as DrawRVSM; returns False when TACAN display is switched off.
    ''' </summary>
    Private Function DrawTACAN(ByVal RouteObjects As clsRouteObjects, ByVal MapItem As clsMapItem) As Boolean
        Try
            If Not ViewHandler.DrawTACAN Then Exit Function

            MapItem.Color = Colors.TACANColor

            Dim MapShape As clsMapShape = FastroutingData.NAVData.Instance(FastroutingData.StartData.NAVDataSet).GetMapShape(MapItem)

            If ShowLabelsForNAVItem(RouteObjects, MapItem) Then DrawNAVLabel(MapShape)
            Return DrawMapShape(MapShape)

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' True only when ShowWaypointLabels is 1 and the item is not on the current route. Example:
    ''' labels on and a three-item route not containing the item gives True; if the route contains
    ''' it, False; with any other ShowWaypointLabels value, always False.
    ''' </summary>
    Private Function ShowLabelsForNAVItem(ByVal RouteObjects As clsRouteObjects, ByVal MapItem As clsMapItem) As Boolean
        ShowLabelsForNAVItem = False
        Try
            ' do not draw labels if we have a flight plan and the item is part of the FP
            ' always draw labels if we have no fp or the nav is not part of the route
            If ShowWaypointLabels = 1 Then
                ' OrElse short-circuits, so Contains is reached only when RouteObjects and its
                ' Items exist and Count is non-zero. An absent or empty route means every item is
                ' labelled.
                If RouteObjects Is Nothing OrElse RouteObjects.Items Is Nothing OrElse RouteObjects.Count = 0 OrElse Not RouteObjects.Contains(MapItem) Then ShowLabelsForNAVItem = True

            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)

        End Try
    End Function
    ''' <summary>
    ''' Checks the visibility switch for the shape's type a second time, then draws the label text
    ''' at the shape's single position. Failures while drawing the label are swallowed, so a bad
    ''' position never stops the shape itself from being drawn.
    ''' </summary>
    Private Function DrawNAVLabel(ByVal MapShape As clsMapShape) As Boolean
        Try
            Dim bDraw As Boolean = False
            ' Types not listed here, RVSM for example, leave bDraw False and never get a label.
            ' NDB labels use DrawNDB even for terminal NDBs.
            If MapShape.Type = MapItemType.VOR Then
                If ViewHandler.DrawVOR() Then bDraw = True
            ElseIf MapShape.Type = MapItemType.NDB Then
                If ViewHandler.DrawNDB() Then bDraw = True
            ElseIf MapShape.Type = MapItemType.AWYFix Then
                If ViewHandler.DrawAWYFix() Then bDraw = True
            ElseIf MapShape.Type = MapItemType.MNPS Then
                If ViewHandler.DrawMNPS() Then bDraw = True
            ElseIf MapShape.Type = MapItemType.UDWP Then
                If ViewHandler.DrawUDWP() Then bDraw = True
            ElseIf MapShape.Type = MapItemType.TACAN Then
                If ViewHandler.DrawTACAN() Then bDraw = True
            End If
            If bDraw = True Then
                Try
                    If (ShowWaypointLabels = 1) Then
                        ' Only single-position shapes are labelled; shapes with several positions
                        ' get no label.
                        If MapShape.Positions.Count = 1 Then
                            'draw labels
                            Dim p As clsMapPoint = FastroutingData.MapData.NewMapPoint(MapShape.Positions(0))
                            ' The offset puts the label 10 pixels right of and 10 above the point,
                            ' since screen y grows downward.
                            DrawLabel(New Point(p.x, p.y), MapShape.LabelText, LabelSize, New Point(10, -10))
                        End If
                    End If
                Catch
                    ' do nothing
                End Try
            End If

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function
#End Region
#Region "Draw Defined Navs"
    ''' <summary>
    ''' Same structure as DrawNDB, using the terminal or enroute VOR switch and VORColor.
    ''' </summary>
    Private Function DrawVOR(ByVal RouteObjects As clsRouteObjects, ByVal MapItem As clsMapItem) As Boolean
        Try
            If MapItem.IsTerminal AndAlso Not ViewHandler.DrawTerminalVOR Then Return True
            If Not MapItem.IsTerminal AndAlso Not ViewHandler.DrawVOR Then Return True

            MapItem.Color = Colors.VORColor

            Dim MapShape As clsMapShape = FastroutingData.NAVData.Instance(FastroutingData.StartData.NAVDataSet).GetMapShape(MapItem)

            If ShowLabelsForNAVItem(RouteObjects, MapItem) Then DrawNAVLabel(MapShape)
            Return DrawMapShape(MapShape)

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    Private Function DrawMNPS(ByVal RouteObjects As clsRouteObjects, ByVal MapItem As clsMapItem) As Boolean
        Try
            ' MNPS items are drawn through DrawAwyFix, so they appear only when both DrawMNPS and
            ' DrawAWYFix are on, and they take AWYFixColor. With MNPS off the result is False.
            If ViewHandler.DrawMNPS Then Return DrawAwyFix(RouteObjects, MapItem)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Dispatches on the runtime type of navaid; the first matching TypeOf branch wins. The new map
    ''' item is returned whether or not it was actually drawn, since the Draw functions' Boolean
    ''' results are discarded. Unrecognised types return Nothing.
    ''' </summary>
    Public Function DrawNavAid(routeObjects As clsRouteObjects, navaid As clsNAVItem) As clsMapItem
        If TypeOf (navaid) Is clsAWYFix Then
            Dim mapItem = New clsMapItem(CType(navaid, clsAWYFix))
            DrawAwyFix(routeObjects, mapItem)
            Return mapItem
        ElseIf TypeOf (navaid) Is clsNDB Then
            Dim mapItem = New clsMapItem(CType(navaid, clsNDB))
            DrawNDB(routeObjects, mapItem)
            Return mapItem
        ElseIf TypeOf (navaid) Is clsVOR Then
            Dim mapItem = New clsMapItem(CType(navaid, clsVOR))
            DrawVOR(routeObjects, mapItem)
            Return mapItem
        ElseIf TypeOf (navaid) Is clsTACAN Then
            Dim mapItem = New clsMapItem(CType(navaid, clsTACAN))
            DrawTACAN(routeObjects, mapItem)
            Return mapItem
        ElseIf TypeOf (navaid) Is clsRVSM Then
            Dim mapItem = New clsMapItem(CType(navaid, clsRVSM))
            DrawRvsm(routeObjects, mapItem)
            Return mapItem
        ElseIf TypeOf (navaid) Is clsUDWP Then
            Dim mapItem = New clsMapItem(CType(navaid, clsUDWP))
            DrawUdwp(mapItem)
            Return mapItem
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns False without drawing when airway fixes are hidden.
    ''' </summary>
    Private Function DrawAwyFix(ByVal RouteObjects As clsRouteObjects, ByVal MapItem As clsMapItem) As Boolean
        Try
            If ViewHandler.DrawAWYFix Then
                MapItem.Color = Colors.AWYFixColor

                Dim MapShape As clsMapShape = FastroutingData.NAVData.Instance(FastroutingData.StartData.NAVDataSet).GetMapShape(MapItem)

                If ShowLabelsForNAVItem(RouteObjects, MapItem) Then DrawNAVLabel(MapShape)
                Return DrawMapShape(MapShape)
            End If

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function
    ''' <summary>
    ''' Draws a user-defined waypoint as a label, a dot and a shape, all only when DrawUDWP is on.
    ''' The label shows MapItem.Id and depends on ItemSize being Large, not on ShowWaypointLabels.
    ''' </summary>
    Public Function DrawUDWP(ByVal MapItem As clsMapItem) As Boolean
        Try
            If ViewHandler.DrawUDWP Then
                ' ToArgb compares the colour values only, so an item already carrying the same
                ' colour under another Color instance is left untouched.
                If MapItem.Color.ToArgb <> Colors.UDWPColor.ToArgb Then MapItem.Color = Colors.UDWPColor

                ' Label errors are ignored so the dot and the shape are still drawn.
                Try
                    If (FastroutingData.Common.ItemSize = MapItemSize.Large) Then
                        'draw labels
                        Dim p As clsMapPoint = FastroutingData.MapData.NewMapPoint(MapItem.Position)
                        DrawLabel(New Point(p.x, p.y), MapItem.Id, LabelSize, New Point(10, -10))
                    End If
                Catch
                    ' DO NOTHING
                End Try

                DrawDot(MapItem)
                Dim MapShape As clsMapShape = FastroutingData.NAVData.Instance(FastroutingData.StartData.NAVDataSet).GetMapShape(MapItem)
                ' Overrides the shape's line colour after GetMapShape, so the outline is yellow
                ' whatever the item colour.
                MapShape.LineColor = Color.Yellow

                Return DrawMapShape(MapShape)
            End If

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function
    ''' <summary>
    ''' Builds a clsUDWP from the graphic's position and Id, wraps it in a map item, and reuses the
    ''' map-item overload, so the same visibility switch and colour apply.
    ''' </summary>
    Public Function DrawUDWP(ByVal UserGraphics As clsUserGraphics) As Boolean
        Try
            Dim UDWP As New clsUDWP(UserGraphics.Position, UserGraphics.Id)
            Dim MapItem As New clsMapItem(UDWP)

            Return DrawUDWP(MapItem)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

#End Region
#End Region
End Class
