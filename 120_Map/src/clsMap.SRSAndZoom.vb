' Manages the map's shared view and route state, all held in PPSData.FastroutingData. It finds the
' stored SRS record that runs from one map item to another and picks the shortest. It looks up SID
' and STAR procedures and wraps positions into map items that are passed to the Draw methods. It
' keeps a bitmap snapshot so a rubber-band line can be redrawn over a restored background. It
' appends route items, adjusting flight level when the cruise-table set changes, and it zooms and
' pans by rewriting the MapData corner positions and calling Initialize.
Imports SelnoTix.Domain.ASNAV
Imports SelnoTix.GrbFastRouting
Imports SelnoTix.Legacy.Geometry
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.NavigationDataManager
Imports SelnoTix.Utility.ASErrorHandling
Imports ASInterfaces.UserInterfaces
Imports System.Drawing
Imports Microsoft.SqlServer.Types


Partial Public Class clsMap
    Implements IDisposable

#Region "Fields"

#End Region


#Region "Methods: SRS"
    ''' <summary>
    ''' Finds the SRS that passes the from item and later the to item, searching only records with
    ''' the given identifier. Unlike the overload without an identifier, it does not filter on
    ''' IsValid.
    ''' </summary>
    Private Function FindSRSInSRSList(ByVal srsIdentifier As String, ByVal fromItem As clsMapItem, ByVal toItem As clsMapItem) As clsSRSData
        Try
            Dim Inside As Boolean
            Dim SRSListAfterFrom As New List(Of clsSRSData)
            Dim currentSRSIdentifierList As List(Of clsSRSData)

            ' If no record carries the identifier, every SRS part in the list becomes a candidate
            ' instead.
            If PPSData.FastroutingData.DataLists.SRSList.Any(Function(srs) srs.Identifier = srsIdentifier) Then
                'foreach srs with same identifier to get all parts
                currentSRSIdentifierList = PPSData.FastroutingData.DataLists.SRSList.Where(Function(srs) srs.Identifier = srsIdentifier).ToList
            Else
                'check ALL SRS parts
                currentSRSIdentifierList = PPSData.FastroutingData.DataLists.SRSList
            End If

            ' A record is a candidate only if a point matching toItem comes at or after the first
            ' point matching fromItem. For example, with points A, B, C, from B to C is accepted,
            ' but from C to A is not. A point matching both items does not end the search, so a
            ' from item equal to the to item needs a later repeat.
            For Each SRS In currentSRSIdentifierList
                For Each pt In SRS.SRSPoints
                    If CompareItems(pt, fromItem) Then Inside = True
                    If Inside AndAlso CompareItems(pt, toItem) AndAlso Not CompareItems(pt, fromItem) Then
                        SRSListAfterFrom.Add(SRS)
                        Exit For
                    End If
                Next

                ' Reset per record so a from match in one SRS cannot satisfy the to match of the
                ' next.
                Inside = False
            Next


            Return GetSRSDataFromTo(SRSListAfterFrom, fromItem, toItem)
        Catch ex As Exception
            ' The original exception is kept as InnerException. Every method below wraps errors
            ' the same way.
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Measures each candidate along its own points, from the from point to the to point, and
    ''' stores the result in UsedDist on the shared clsSRSData object. It returns the record with
    ''' the smallest value, or Nothing for an empty list.
    ''' </summary>
    Private Function GetSRSDataFromTo(srsItems As List(Of clsSRSData), fromItem As clsMapItem, toItem As clsMapItem) As clsSRSData
        Try

            Dim SRSDistance As Double
            Dim Inside As Boolean
            Dim tmpPt As clsSRSData.clsSRSPoint
            Dim shortestSRS As clsSRSData = Nothing

            For Each srsitem In srsItems

                SRSDistance = 0
                Inside = False
                tmpPt = Nothing

                For Each pt In srsitem.SRSPoints
                    ' The test runs before the from check on the same point, so distance begins
                    ' with the leg leaving the from point. For example, with from A, then B, then
                    ' to C, and legs of 10 and 20, UsedDist is 30.
                    If Inside AndAlso tmpPt IsNot Nothing Then
                        SRSDistance += tmpPt.Position.GCDistanceTo(pt.Position)
                    End If

                    ' Matching uses CompareItems, the same test that built the candidate list.
                    If CompareItems(pt, fromItem) Then Inside = True
                    If Inside AndAlso CompareItems(pt, toItem) AndAlso Not CompareItems(pt, fromItem) Then
                        srsitem.UsedDist = SRSDistance
                        Exit For
                    End If

                    tmpPt = pt
                Next

                ' The first candidate seeds the minimum. The strict < keeps the earlier record on
                ' a tie.
                If shortestSRS Is Nothing Then shortestSRS = srsitem
                If srsitem.UsedDist < shortestSRS.UsedDist Then shortestSRS = srsitem
            Next

            Return shortestSRS
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Two rules count as a match, and a Nothing argument never matches. Equal IDs match only if
    ''' the positions are also equal. A point whose ID passes clsPosition.IsPosition matches any
    ''' item at the same position, whatever the item's Id.
    ''' </summary>
    Private Function CompareItems(srsPoint As clsSRSData.clsSRSPoint, mapItem As clsMapItem) As Boolean
        If srsPoint Is Nothing OrElse mapItem Is Nothing Then Return False

        If srsPoint.ID = mapItem.Id Then
            ' A shared ID at a different position is treated as a different point.
            If Not srsPoint.Position.Equals(mapItem.Position) Then Return False
            Return True
        ElseIf clsPosition.IsPosition(srsPoint.ID) AndAlso mapItem.Position.Equals(srsPoint.Position) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Same candidate search as the identifier overload, but over every record with IsValid set. It
    ''' returns Nothing when either item is missing.
    ''' </summary>
    Private Function FindSRSInSRSList(ByVal fromItem As clsMapItem, ByVal toItem As clsMapItem) As clsSRSData
        Try
            If fromItem Is Nothing OrElse toItem Is Nothing Then Return Nothing
            Dim Inside As Boolean
            Dim SRSListAfterFrom As New List(Of clsSRSData)

            For Each srs In PPSData.FastroutingData.DataLists.SRSList.Where(Function(s) s.IsValid).ToList
                For Each pt In srs.SRSPoints
                    If CompareItems(pt, fromItem) Then Inside = True
                    If Inside AndAlso CompareItems(pt, toItem) AndAlso Not CompareItems(pt, fromItem) Then
                        SRSListAfterFrom.Add(srs)
                        Exit For
                    End If
                Next

                Inside = False
            Next

            Return GetSRSDataFromTo(SRSListAfterFrom, fromItem, toItem)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns the already loaded record with this SRSId if there is one. Otherwise it fetches the
    ''' record through NAVDataHelperInstance and returns it without adding it to SRSList.
    ''' </summary>
    Private Function FindSRSInSRSList(ByVal SRSId As Integer) As clsSRSData
        Try
            'alreadz loaded?
            For Each srs In PPSData.FastroutingData.DataLists.SRSList
                If srs.SRSId = SRSId Then Return srs
            Next

            Dim srsData = NAVDataHelperInstance.GetSRSItemById(SRSId)


            Return srsData
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

#End Region

#Region "Methods: Zoom"
    ''' <summary>
    ''' The list is loaded only while it is empty. A later call with other airports leaves a loaded
    ''' list unchanged. Map_Action is raised before and after the load with the MapProcess text.
    ''' </summary>
    Public Sub LoadSIDSTARAvlb(ADEP As clsAPT, DEST As clsAPT)
        Dim tmpMapProc As New MapProcess
        Try
            If PPSData.FastroutingData.DataLists.SIDSTARCSVList.Count = 0 Then
                tmpMapProc.Start("Loading SID/STAR Closure list")
                RaiseEvent Map_Action(tmpMapProc.ToString)
                PPSData.FastroutingData.DataLists.SIDSTARCSVList = PPSData.FastroutingData.FileData.LoadSIDSTARAvlb(m_CurrentUser, ADEP, DEST)
                tmpMapProc.Stop("SID/STAR Closure list loaded.")
                RaiseEvent Map_Action(tmpMapProc.ToString)
            End If
        Catch ex As Exception
            Throw New Exception("clsMap - LoadSIDSTARAvlb", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads all SRS sources on each call, clearing the NAT entries before loading NAT. It then
    ''' checks only the first point of each SRS, so a point that appears later in a record returns
    ''' False.
    ''' </summary>
    Function IsPointOnSRS(PtId As String, Pos As clsPosition) As Boolean
        Try
            LoadSRS()
            LoadRADSRS()
            ClearNATSRS()
            LoadNAT()
            LoadAUSOTS()
            LoadPACOTS()

            For Each SRS As clsSRSData In PPSData.FastroutingData.DataLists.SRSList
                If SRS.FirstPointId = PtId AndAlso SRS.SRSPoints.Item(0).Position.Equals(Pos) Then Return True
            Next

            Return False
        Catch ex As Exception
            Throw New Exception("clsMap - IsPointOnSRS", ex)
        End Try
    End Function

    ''' <summary>
    ''' The helper takes the point ID first and the airport ID second, which is the reverse of this
    ''' method's parameter order.
    ''' </summary>
    Public Function GetLongestSID(ADEPId As String, PtId As String) As clsSidData
        Try
            'get longest sid
            Return NAVDataHelperInstance.GetLongestSID(PtId, ADEPId, Nothing)
        Catch ex As Exception
            Throw New Exception("clsMap - GetLongestSID", ex)
        End Try
    End Function

    Public Function GetSIDFromId(airportId As String, sidId As String) As clsSIDData
        Return NAVDataHelperInstance.GetSIDDataFromId(sidId, airportId)
    End Function

    ''' <summary>
    ''' Same reversed argument order as GetLongestSID, with fixed values passed for the remaining
    ''' helper arguments.
    ''' </summary>
    Public Function GetLongestSTAR(DESTId As String, PtId As String) As clsStarData
        Try
            Return NAVDataHelperInstance.GetLongestSTAR(PtId, DESTId, True, Nothing)
        Catch ex As Exception
            Throw New Exception("clsMap - GetLongestSTAR", ex)
        End Try
    End Function

    Public Function GetSTARFromId(airportId As String, starId As String) As clsStarData
        Return NAVDataHelperInstance.GetSTARDataFromId(starId, airportId)
    End Function

    Public Sub NewBorderShape(ByVal Positions As List(Of clsPosition), ByVal Id As String)
        Try
            ' The positions are wrapped in a clsBorderShape inside a new clsMapItem and drawn
            ' immediately. Nothing is added to the route.
            DrawBorderShape(New clsMapItem(New clsBorderShape(Positions)))
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    Public Sub NewGreatCircleLine(ByVal StartPosition As clsPosition, ByVal EndPosition As clsPosition, ByVal Id As String)
        DrawGreatCircleLine(New clsMapItem(New clsGreatCircleLine(StartPosition, EndPosition, Id)))
    End Sub

    Public Sub NewGreatCircleLine(ByVal StartPosition As clsPosition, ByVal EndPosition As clsPosition, ByVal Id As String, ByVal Color As Color)
        DrawGreatCircleLine(New clsMapItem(New clsGreatCircleLine(StartPosition, EndPosition, Id, Color)))
    End Sub

    Public Sub NewRubberbandLine(StartPosition As clsPosition, EndPosition As clsPosition, Id As String)
        DrawRubberbandLine(New clsMapItem(New clsRubberbandLine(StartPosition, EndPosition, Id)))
    End Sub

    ''' <summary>
    ''' Stores a copy rather than a reference, so later drawing on Image does not alter the
    ''' snapshot.
    ''' </summary>
    Public Sub SaveRubberbandBit()
        Try
            _RubberbandBit = Image.Clone
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    Public Sub ClearRubberbandBit()
        Try
            _RubberbandBit = Nothing
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Swaps in either a copy of the snapshot or a blank bitmap of the current map size. Copying
    ''' keeps the snapshot reusable for the next restore.
    ''' </summary>
    Public Sub LoadRubberbandBit()
        Try
            Dim oldImage As Bitmap = Image
            If _RubberbandBit Is Nothing Then
                Image = New Bitmap(PPSData.FastroutingData.MapData.MapWidth, PPSData.FastroutingData.MapData.MapHeight)
            Else
                Image = _RubberbandBit.Clone
            End If
            ' The old Graphics object draws on the old bitmap, so it is disposed with that bitmap.
            ' A new one is then bound to the new Image; drawing through g without this step would
            ' target a disposed image.
            If g IsNot Nothing Then g.Dispose()
            If oldImage IsNot Nothing Then oldImage.Dispose()
            g = Graphics.FromImage(Image)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the airway route colour and always runs the cruise-table check.
    ''' </summary>
    Public Sub NewRouteLine(ByVal Objects As PPSData.clsRouteObjects, ByVal FromPosition As clsPosition, ByVal ToItem As clsMapItem, ByVal PerformDistanceCalculation As Boolean)
        NewRouteLine(Objects, FromPosition, ToItem, Colors.RouteLineAWYColor, True, PerformDistanceCalculation)
    End Sub

    ''' <summary>
    ''' Appends ToItem to the route unless it repeats the last entry. Cruise tables are checked
    ''' before the item is added, so Flightlevel and ChangeFL are already set when listeners receive
    ''' Map_RouteObjectAdded.
    ''' </summary>
    Public Sub NewRouteLine(ByVal RouteObjects As PPSData.clsRouteObjects, ByVal FromPosition As clsPosition, ByVal ToItem As clsMapItem, ByVal Color As Color, ByVal CheckCruiseTables As Boolean, ByVal PerformDistanceCalculation As Boolean)
        Try
            Dim MI As clsMapItem
            Dim LastMI As clsMapItem
            MI = ToItem
            If MI Is Nothing Then Exit Sub
            s_Log.DebugFormat("NewRouteLine - ToItem: {0}", MI.Id)

            MI.RouteColor = Color


            If RouteObjects.Items IsNot Nothing AndAlso RouteObjects.Items.Count > 0 Then
                LastMI = RouteObjects.Items(RouteObjects.Count - 1)

                If LastMI.Type <> MapItemType.transparent Then
                    ' Duplicate guard: a last item that is not transparent, has the same Id and
                    ' lies less than 1 GCDistanceTo unit away means the call returns without
                    ' adding anything. A repeated click on the same waypoint is therefore ignored.
                    If LastMI.Id = ToItem.Id AndAlso LastMI.Position.GCDistanceTo(ToItem.Position) < 1 Then Exit Sub
                End If
            End If

            If CheckCruiseTables Then DoCheckCruiseTables(MI)

            s_Log.DebugFormat("Adding RouteObject: {0}", MI.Id)
            RouteObjects.Add(MI)
            ' The distance is recalculated over the whole route, and only when the caller asks for
            ' it.
            If PerformDistanceCalculation Then RouteDistance = CalcRouteDistance(RouteObjects)
            s_Log.DebugFormat("RouteObject: {0} added - raising Map_RouteObjectAdded event", MI.Id)
            RaiseEvent Map_RouteObjectAdded(MI)

            ' ChangeFL comes from DoCheckCruiseTables or from the item itself. It marks the cruise
            ' table as changed and passes the item's new flight level to listeners.
            If MI.ChangeFL Then
                PPSData.CruiseTableHandler.CruiseTableChanged = True
                RaiseEvent Map_ChangeFL(MI.Flightlevel, True, False, False)
            End If

            If MI.CurrentCruiseTable <> "" Then PPSData.CruiseTableHandler.CurrentCruiseTable = MI.CurrentCruiseTable
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Picks the navigation point the route joins at: the last point of a SID, the first point of a
    ''' STAR, or else the item's own Id. It then compares the cruise tables of that point with the
    ''' current set.
    ''' </summary>
    Public Sub DoCheckCruiseTables(ByVal MI As clsMapItem)
        Try
            Dim initId As String = ""
            Dim idToLook As String
            If MI.Type = MapItemType.SID Then
                idToLook = DirectCast(MI.Item, clsSidData).LastPoint.ID
            ElseIf MI.Type = MapItemType.STAR Then
                idToLook = DirectCast(MI.Item, clsStarData).FirstPoint.ID
            Else
                idToLook = MI.Id
            End If

            If TypeOf (MI.Item) Is clsNAVItem Then
                UpdateCruiseTableListForNavItem(idToLook, CType(MI.Item, clsNAVItem).Awy)
                ' initId is still empty here, so the nearest flight level is looked up with an
                ' empty table ID.
                If CType(MI.Item, clsNAVItem).RVSMEnEx <> "0" Then
                    MI.Flightlevel = PPSData.FastroutingData.RouteData.GetNearestFlightlevelInCruiseTable(PPSData.FastroutingData.StartData.FlightLevel, initId)
                    MI.ChangeFL = True
                End If
            End If

            Dim CruiseTableList As List(Of String) = PPSData.FastroutingData.RouteData.GetCruiseTableListForNavId(idToLook)

            If CruiseTableList.Count > 0 Then
                ' With a single table, an empty current set simply takes it with no level change.
                ' A different current set is replaced by this table, and the level is moved to the
                ' nearest one in it.
                If CruiseTableList.Count = 1 Then '' If 1 than check if that 1 is identical to this which is already in the list

                    If PPSData.CruiseTableHandler.CurrentCruiseTableList.Count = 0 Then  '' if not than store it
                        PPSData.CruiseTableHandler.CurrentCruiseTableList.Add(CruiseTableList(0))
                    ElseIf Not PPSData.CruiseTableHandler.CurrentCruiseTableList.Contains(CruiseTableList(0)) Then
                        initId = CruiseTableList(0)
                        MI.Flightlevel = PPSData.FastroutingData.RouteData.GetNearestFlightlevelInCruiseTable(PPSData.FastroutingData.StartData.FlightLevel, initId)
                        MI.ChangeFL = True
                        PPSData.CruiseTableHandler.CurrentCruiseTableList.Clear() '' Delete everything
                        PPSData.CruiseTableHandler.CurrentCruiseTableList.Add(initId) '' and add the new one
                    End If
                ElseIf CruiseTableList.Count > 1 Then
                    If PPSData.CruiseTableHandler.CurrentCruiseTableList.Count = 0 Then
                        initId = CruiseTableList(0)
                        PPSData.CruiseTableHandler.CurrentCruiseTableList.Add(initId)
                    Else
                        For Each s As String In CruiseTableList
                            If Not PPSData.CruiseTableHandler.CurrentCruiseTableList.Contains(s) Then
                                initId = s
                                MI.Flightlevel = PPSData.FastroutingData.RouteData.GetNearestFlightlevelInCruiseTable(PPSData.FastroutingData.StartData.FlightLevel, initId)
                                MI.ChangeFL = True
                                PPSData.CruiseTableHandler.CurrentCruiseTableList.Clear()
                                PPSData.CruiseTableHandler.CurrentCruiseTableList.AddRange(CruiseTableList)
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Awys is a slash-separated list of airway IDs, for example "A1/B2" gives two IDs; empty
    ''' pieces are dropped. Each airway is looked up with NavId as both ends, and the cruise table
    ''' of every segment whose PtId is NavId is added for that point.
    ''' </summary>
    Public Sub UpdateCruiseTableListForNavItem(NavId As String, Awys As String)
        Try
            'Declare arr0 as string for awys.split
            Dim Arr0() As String
            'Declare i as integer to go thrue the array0
            Dim i As Integer
            Dim AWYId As String
            'Declare NAVIDFrom and NAVIDTo
            Dim NAVIDFrom As String
            Dim NAVIDTo As String
            Dim AWY As clsAirWay

            Arr0 = Awys.Split("/".ToCharArray, System.StringSplitOptions.RemoveEmptyEntries)
            For i = 0 To Arr0.Length - 1
                AWYId = Arr0(i)
                If AWYId <> "" Then
                    NAVIDFrom = NavId
                    NAVIDTo = NavId
                    ' FindAWY uses the start flight level and the TACAN route setting from
                    ' StartData.
                    AWY = NavigationDataHelperInstance.FindAWY(AWYId, NAVIDFrom, NAVIDTo, PPSData.FastroutingData.StartData.FlightLevel, PPSData.FastroutingData.StartData.LoadTacanRoutes)
                    If AWY IsNot Nothing Then
                        For Each S As clsAirWaySegment In AWY.AwySegments
                            If S.PtId = NavId Then
                                AddAwySegmentToCruiseTable(S.CruiseTable, NavId)
                            End If
                        Next
                    End If
                End If
            Next
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub


    Public Sub NewZoomCross(Position As clsPosition, Id As String)
        Try
            DrawZoomCross(New clsMapItem(New clsZoomCross(Position)))
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The bullseye is stored in the shared UserGraphics list, so it stays with the flight data
    ''' rather than only on the image. Its ID is "BULLSEYE" plus the counter value, and the map is
    ''' refreshed so it appears at once.
    ''' </summary>
    Public Sub NewBullsEye(Position As clsPosition, Id As String)
        Try
            Dim userGraphic As New clsUserGraphics
            userGraphic.Type = "BULLSEYE"
            userGraphic.Id = "BULLSEYE" & PPSData.FastroutingData.UserGraphics.BullsEyeCounter()
            userGraphic.Position = Position
            PPSData.FastroutingData.DataLists.UserGraphics.Add(userGraphic)
            DrawBullsEye(userGraphic)

            Refresh()
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Draws and appends the item and notifies listeners. Unlike NewRouteLine, it does no duplicate
    ''' check, cruise-table check or distance update.
    ''' </summary>
    Public Sub NewStayItem(Objects As PPSData.clsRouteObjects, MI As clsMapItem)
        Try
            DrawStayItem(MI)
            Objects.Add(MI)
            RaiseEvent Map_RouteObjectAdded(MI)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub
    Public Sub NewRoutePoint(Position As clsPosition, Id As String)
        Try
            DrawRoutePoint(New clsMapItem(New clsRoutePoint(Position)))
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' ZoomInProgress is true only while Initialize runs, and the Finally resets it even when
    ''' Initialize throws.
    ''' </summary>
    Public Sub Zoom(Pos1 As clsPosition, Pos2 As clsPosition)
        Try
            PPSData.FastroutingData.MapData.ZoomInProgress = True
            Initialize(Pos1, Pos2)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        Finally
            PPSData.FastroutingData.MapData.ZoomInProgress = False
        End Try
    End Sub

    ''' <summary>
    ''' ZoomFaktor is a percentage of LatGrader, taken half from each edge. The / operator gives
    ''' floating-point results in VB. For example, bottom 40, top 60, LatGrader 20 and factor 50
    ''' give 45 and 55. A negative factor widens the view, and zero rescales the current corners.
    ''' </summary>
    Public Sub Zoom(ZoomFaktor As Integer)
        Try
            Dim x1 As Single
            Dim x2 As Single
            Dim y1 As Single
            Dim y2 As Single
            Dim Pos1 As clsPosition
            Dim Pos2 As clsPosition

            If ZoomFaktor <> 0 Then
                PPSData.FastroutingData.MapData.ZoomInProgress = True
                ' Latitudes are clamped to -90..90 so a large negative factor cannot go past a
                ' pole.
                y1 = CSng(PPSData.FastroutingData.MapData.BottomLeftPosition.Latitude + PPSData.FastroutingData.MapData.LatGrader * (ZoomFaktor / 100 / 2))
                If y1 > 90 Then
                    y1 = 90
                ElseIf y1 < -90 Then
                    y1 = -90
                End If

                ' Finds the centre longitude. When the left edge has a larger longitude than the
                ' right edge, the view crosses the 180 meridian. For example, left 160 and right
                ' -170 give 20 > 10, so x1 = 180 - (20 - 10) / 2 = 175.
                If PPSData.FastroutingData.MapData.BottomLeftPosition.Longitude < PPSData.FastroutingData.MapData.TopRightPosition.Longitude Then
                    x1 = CSng((PPSData.FastroutingData.MapData.BottomLeftPosition.Longitude + PPSData.FastroutingData.MapData.TopRightPosition.Longitude) / 2)
                ElseIf PPSData.FastroutingData.MapData.TopRightPosition.Longitude < 0 Then
                    If 180 - PPSData.FastroutingData.MapData.BottomLeftPosition.Longitude > 180 + PPSData.FastroutingData.MapData.TopRightPosition.Longitude Then
                        x1 = CSng(180 - (180 - PPSData.FastroutingData.MapData.BottomLeftPosition.Longitude - (180 + PPSData.FastroutingData.MapData.TopRightPosition.Longitude)) / 2)
                    Else
                        x1 = CSng(-(180 - (180 + PPSData.FastroutingData.MapData.TopRightPosition.Longitude - (180 - PPSData.FastroutingData.MapData.BottomLeftPosition.Longitude)) / 2))
                    End If
                Else
                    ' Reached when the left longitude is not smaller but the right longitude is
                    ' not negative, where a plain average is used.
                    x1 = CSng((PPSData.FastroutingData.MapData.BottomLeftPosition.Longitude + PPSData.FastroutingData.MapData.TopRightPosition.Longitude) / 2)
                End If

                y2 = CSng(PPSData.FastroutingData.MapData.TopRightPosition.Latitude - PPSData.FastroutingData.MapData.LatGrader * (ZoomFaktor / 100 / 2))
                If y2 > 90 Then
                    y2 = 90
                ElseIf y2 < -90 Then
                    y2 = -90
                End If

                ' Both positions share the centre longitude, so only the latitudes carry the new
                ' extent into Initialize.
                x2 = x1
                Pos1 = New clsPosition(y1, x1)
                Pos2 = New clsPosition(y2, x2)

                Initialize(Pos1, Pos2)
            Else
                ' A zero factor keeps the corners, recomputes the scale with them and redraws.
                PPSData.FastroutingData.MapData.SetScale(PPSData.FastroutingData.MapData.BottomLeftPosition, PPSData.FastroutingData.MapData.TopRightPosition, True)
                Initialize()
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        Finally
            PPSData.FastroutingData.MapData.ZoomInProgress = False
        End Try
    End Sub

    ''' <summary>
    ''' Pans by shifting both corners of the view by Degrees. ulLat and ulLon hold the bottom-left
    ''' corner, and urLat and urLon hold the top-right corner.
    ''' </summary>
    Public Sub MoveMap(ByVal Direction As MapDirection, ByVal Degrees As Double)
        Dim ulLat As Double
        Dim ulLon As Double
        Dim urLat As Double
        Dim urLon As Double

        Try
            ulLat = PPSData.FastroutingData.MapData.BottomLeftPosition.Latitude
            ulLon = PPSData.FastroutingData.MapData.BottomLeftPosition.Longitude
            urLat = PPSData.FastroutingData.MapData.TopRightPosition.Latitude
            urLon = PPSData.FastroutingData.MapData.TopRightPosition.Longitude

            Select Case Direction
                Case MapDirection.Up
                    ' A shift that would pass the pole pins the top edge at 90 and keeps the view
                    ' height. For example, bottom 70 and top 85 moved up by 10 give bottom 75 and
                    ' top 90.
                    If urLat + Degrees <= 90 Then
                        ulLat += Degrees
                        urLat += Degrees
                    Else
                        Dim h As Double = urLat - ulLat
                        urLat = 90
                        ulLat = urLat - h
                    End If
                Case MapDirection.Down
                    ' Same rule at the south pole, pinning the bottom edge at -90.
                    If ulLat - Degrees >= -90 Then
                        ulLat -= Degrees
                        urLat -= Degrees
                    Else
                        Dim h As Double = urLat - ulLat
                        ulLat = -90
                        urLat = ulLat + h
                    End If
                ' Longitudes are shifted with no wrapping or limit in this method.
                Case MapDirection.Left
                    ulLon -= Degrees
                    urLon -= Degrees
                Case MapDirection.Right
                    ulLon += Degrees
                    urLon += Degrees
            End Select

            ' New position objects are written back to MapData, and Initialize redraws the map
            ' from them.
            PPSData.FastroutingData.MapData.BottomLeftPosition = New clsPosition(ulLat, ulLon)
            PPSData.FastroutingData.MapData.TopRightPosition = New clsPosition(urLat, urLon)
            Initialize()
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub
#End Region


End Class
