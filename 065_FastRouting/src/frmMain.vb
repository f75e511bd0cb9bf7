Imports AutorouteClasses
Imports PPSData
Imports PPSData.FastroutingData
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.NavigationDataManager
Imports SelnoTix.Foundation.ASWebServices

''' <summary>
''' FastRouting's map window: hosts the map, builds the start-up route on it and opens the dialogs
''' from its menu. Map clicks pick the via / not-via points of the auto-route while that is on. The
''' route's points are listed in the grid below the map; the arrows on the map's edges move it.
''' </summary>
Public Class frmMain
    ''' <summary>The input of the last auto-route, kept for the dialogs that read it back.</summary>
    Public Shared AutoRouteStartData As clsAutorouteStartData
    Public Shared AutorouteViaList As New List(Of clsMapItem)
    Public Shared AutorouteNotViaList As New List(Of clsMapItem)
    Public AutorouteDistance As Double
    ''' <summary>The routes that the auto-routes of this session found, for the routes dialog.</summary>
    Private ReadOnly FoundRoutes As New List(Of clsRoute)

    Public Event MapAction(ByVal strAction As String)
    Public Event AutorouteViaNotViaItemSelected(ByVal MI As clsMapItem)

    Private WithEvents MainMap As Map.clsMap
    Private Actions As New List(Of String)
    Private PickViaNotVia As Boolean
    ''' <summary>The airway of the route line being drawn, "" for a direct one; kept with each route point.</summary>
    Private Airway As String = ""

    Private ReadOnly Property NavHelper As NavigationDataHelper
        Get
            Return NavigationDataHelper.Instance(StartData.NAVDataSet.ConnectionString)
        End Get
    End Property

#Region "Start"
    ''' <summary>The window's size and place of the last session; none saved leaves the designer's.</summary>
    Public Sub ReadSizeAndLocation()
        If Not My.Settings.MainFormSize.IsEmpty Then Me.Size = My.Settings.MainFormSize
        Me.Location = My.Settings.MainFormLocation
    End Sub

    ''' <summary>Keeps the window on a screen.</summary>
    Public Sub SetLocation()
        If Not Screen.AllScreens.Any(Function(s) s.WorkingArea.IntersectsWith(Me.Bounds)) Then
            Me.Location = Screen.PrimaryScreen.WorkingArea.Location
        End If
    End Sub

    ''' <summary>Creates the map for the user and loads the basic data; the map spans departure to destination, or the airway to show.</summary>
    Public Sub LoadForm()
        StartData.RouteObjects = New PPSData.clsRouteObjects
        StartData.RouteDataSet = RouteData.CreateRouteDataSet()
        ' The levels that the flight level dialog offers.
        RouteData.MakeFLLists()
        MainMap = New Map.clsMap(StartData.CurrentUser, Me)
        MainMap.Dock = DockStyle.Fill
        MainMap.PBox.BringToFront()
        PlaceArrows()
        MainMap.LoadStam()
        MainMap.LoadStartup()
        Dim Airway As clsAirWay = Nothing
        If StartData.StartUpMode = FastroutingMode.ShowAirway AndAlso Not String.IsNullOrEmpty(StartData.AirwayId) Then Airway = MainMap.FindAirway(StartData.AirwayId, 0, True)
        If StartData.ADEP IsNot Nothing AndAlso StartData.DEST IsNot Nothing Then
            MainMap.Initialize(StartData.ADEP.Position, StartData.DEST.Position)
            ' The map keeps the navaids near each airport (DepDestNAVList) around these positions.
            StartData.ADEPAirwayRefPosition = StartData.ADEP.Position
            StartData.DESTAirwayRefPosition = StartData.DEST.Position
        ElseIf Airway IsNot Nothing AndAlso Airway.AwySegments.Count > 0 Then
            ' The airway to show spans the map.
            Dim Points = Airway.AwySegments.Select(Function(s) s.Position).ToList()
            MainMap.Initialize(New clsPosition(Points.Min(Function(p) p.Latitude), Points.Min(Function(p) p.Longitude)),
                               New clsPosition(Points.Max(Function(p) p.Latitude), Points.Max(Function(p) p.Longitude)))
        Else
            MainMap.Initialize()
        End If
        ' The map's first area, which the via / not-via search and the tracks keep to.
        StartData.OrigBLPos = MapData.BottomLeftPosition
        StartData.OrigTRPos = MapData.TopRightPosition
    End Sub

    ''' <summary>The arrows that move the map, over its edges (the map's own controls are its labels, which it clears).</summary>
    Private Sub PlaceArrows()
        arwUp.Image = My.Resources.ARW08UP
        arwDown.Image = My.Resources.ARW08DN
        arwLeft.Image = My.Resources.ARW08UP
        arwLeft.Image.RotateFlip(RotateFlipType.Rotate270FlipNone)
        arwRight.Image = My.Resources.ARW08UP
        arwRight.Image.RotateFlip(RotateFlipType.Rotate90FlipNone)
        Controls.AddRange({arwUp, arwDown, arwLeft, arwRight})
        Dim Area As Rectangle = MainMap.PBox.Bounds
        arwUp.Location = New Point(Area.Left + (Area.Width - arwUp.Width) \ 2, Area.Top)
        arwUp.Anchor = AnchorStyles.Top
        arwDown.Location = New Point(Area.Left + (Area.Width - arwDown.Width) \ 2, Area.Bottom - arwDown.Height)
        arwDown.Anchor = AnchorStyles.Bottom
        arwLeft.Location = New Point(Area.Left, Area.Top + (Area.Height - arwLeft.Height) \ 2)
        arwLeft.Anchor = AnchorStyles.Left
        arwRight.Location = New Point(Area.Right - arwRight.Width, Area.Top + (Area.Height - arwRight.Height) \ 2)
        arwRight.Anchor = AnchorStyles.Right
        For Each Arrow As clsArrowIcon In {arwUp, arwDown, arwLeft, arwRight}
            Arrow.BringToFront()
        Next
    End Sub

    ''' <summary>Shows the map in the start-up mode: the route to edit, the airway, or the route's waypoints.</summary>
    Public Sub Start()
        Me.Text = My.Settings.FastroutingApplicationTitle
        Select Case StartData.StartUpMode
            Case FastroutingMode.ShowAirway
                If StartData.AirwayMainId >= 0 Then
                    MainMap.DrawAWYByMainIdFromSQL(StartData.AirwayMainId)
                Else
                    MainMap.DrawAWYFromSQL(StartData.AirwayId)
                End If
                Me.Text = Me.Text & " - " & StartData.AirwayId
            Case Else
                If StartData.CreateInitDep Then MainMap.CreateStartup()
                BuildRoute(StartData.ATCRoute)
                DrawLayers()
                Me.Text = Me.Text & " - " & StartData.StrAdep & " " & StartData.StrDest
        End Select
        ' The route's points in the grid, bound once they are laid.
        RouteGrid.DataSource = StartData.RouteDataSet.Tables(0)
        MainMap.Refresh()
        Me.Visible = True
    End Sub

    ''' <summary>
    ''' Lays an ATC route ("DCT", points, airways between two points) from departure on the route
    ''' objects and draws it; each point is the one of its name closest to the previous point.
    ''' </summary>
    Public Sub BuildRoute(ByVal ATCRoute As String)
        If String.IsNullOrEmpty(ATCRoute) OrElse ATCRoute = "NEWROUTE" OrElse StartData.ADEP Is Nothing Then Exit Sub
        Dim Objects As PPSData.clsRouteObjects = StartData.RouteObjects
        Dim LastItem As New clsMapItem(StartData.ADEP)
        Airway = ""
        For Each Token As String In ATCRoute.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            If Token = "DCT" OrElse Token = StartData.ADEP.Id OrElse (StartData.DEST IsNot Nothing AndAlso Token = StartData.DEST.Id) Then Continue For
            If NavHelper.IsAirway(Token) Then
                Airway = Token
                Continue For
            End If
            Dim Item As clsMapItem = NavHelper.FindClosestNavMapItem(Token, LastItem.Position)
            If Item Is Nothing Then
                OnMapAction("Route item not found: " & Token)
                Continue For
            End If
            If Airway = "" Then
                MainMap.NewRouteLine(Objects, LastItem.Position, Item, True)
            Else
                MainMap.CreateRouteByName(Objects, Airway, LastItem, Item, True)
            End If
            Airway = ""
            LastItem = Item
        Next
        Airway = ""
        If StartData.DEST IsNot Nothing Then MainMap.NewRouteLine(Objects, LastItem.Position, New clsMapItem(StartData.DEST), True)
        MainMap.UpdateMap(Objects)
    End Sub

    ''' <summary>
    ''' The layers that the view's flags switch on (each method keeps to its flag): the standard
    ''' routes with the NAT, PACOTS and AUSOTS tracks, the ETOPS circles and the winds. A layer that
    ''' fails is logged and leaves the others.
    ''' </summary>
    Private Sub DrawLayers()
        If StartData.ADEP Is Nothing OrElse StartData.DEST Is Nothing Then Exit Sub
        For Each Layer As Action In {Sub() MainMap.CreateSRS(StartData.RouteObjects), AddressOf MainMap.DrawETOPSFromSQL, AddressOf MainMap.DrawWind, AddressOf MainMap.UpdateWindGraphics}
            Try
                Layer()
            Catch ex As Exception
                ErrorHandler.CatchError(ex)
            End Try
        Next
    End Sub

    ''' <summary>The map drawn anew over its current area, with the route and the layers.</summary>
    Private Sub RedrawMap()
        MainMap.UpdateMap(StartData.RouteObjects)
        DrawLayers()
        MainMap.Refresh()
    End Sub
#End Region

#Region "Called by the dialogs"
    Public Sub DrawAirway(ByVal Airway As clsAirWay)
        MainMap.DrawAirWay(Airway, Nothing)
        MainMap.Refresh()
    End Sub

    Public Sub ShowItemOnMap(ByVal Item As clsMapItem)
        MainMap.NewZoomCross(Item.Position, Item.Id)
        MainMap.Refresh()
    End Sub

    ''' <summary>
    ''' Draws an auto-route's result in place of the route on the map, leg by leg to its end point: a
    ''' standard-route leg along its standard route (by its id), an airway leg along its airway, any other
    ''' direct. As in BuildRoute, the airports' legs are left to the route's start and its line to DEST.
    ''' </summary>
    Public Sub DrawRoute(ByVal Route As clsRoute)
        StartData.RouteObjects = New PPSData.clsRouteObjects
        RouteData.ClearRouteDataSet(StartData.RouteDataSet)
        Dim Objects As PPSData.clsRouteObjects = StartData.RouteObjects
        Dim LastItem As New clsMapItem(StartData.ADEP)
        Dim SRSId As Integer
        For Each Leg As clsAutoRouteSegment In Route.RouteStart.Concat(Route.RouteSegments)
            If Leg.SlutId = StartData.ADEP.Id OrElse (StartData.DEST IsNot Nothing AndAlso Leg.SlutId = StartData.DEST.Id) Then Continue For
            Dim Item As clsMapItem = NavHelper.FindClosestNavMapItem(Leg.SlutId, Leg.SlutPos)
            If Item Is Nothing Then
                OnMapAction("Route item not found: " & Leg.SlutId)
                Continue For
            End If
            If Leg.Type = SelnoTix.Legacy.AutorouteClasses.ASType.SRS AndAlso Integer.TryParse(Leg.Airway, SRSId) Then
                MainMap.CreateRouteBySRS(Objects, SRSId, LastItem, Item, True)
            ElseIf NavHelper.IsAirway(Leg.Airway) Then
                Airway = Leg.Airway
                MainMap.CreateRouteByName(Objects, Leg.Airway, LastItem, Item, True)
            Else
                MainMap.NewRouteLine(Objects, LastItem.Position, Item, True)
            End If
            Airway = ""
            LastItem = Item
        Next
        If StartData.DEST IsNot Nothing Then MainMap.NewRouteLine(Objects, LastItem.Position, New clsMapItem(StartData.DEST), True)
        MainMap.UpdateMap(Objects)
        MainMap.Refresh()
    End Sub

    Private Sub ReplaceRoute(ByVal ATCRoute As String)
        StartData.RouteObjects = New PPSData.clsRouteObjects
        RouteData.ClearRouteDataSet(StartData.RouteDataSet)
        BuildRoute(ATCRoute)
        MainMap.Refresh()
    End Sub

    Public Sub DrawArc(ByVal Position As clsPosition, ByVal Distance As Double)
        AddUserGraphic("ARC", Position, 0, Distance)
    End Sub

    Public Sub DrawRadial(ByVal Position As clsPosition, ByVal Radial As Double, ByVal Distance As Double)
        AddUserGraphic("RADIAL", Position, Radial, Distance)
    End Sub

    Public Sub DrawUserDefinedWaypoint(ByVal Position As clsPosition, ByVal Radial As Double, ByVal Distance As Double)
        AddUserGraphic("UDWP", Position, Radial, Distance)
    End Sub

    ''' <summary>A user waypoint at the bearing and distance from the position, added to the route.</summary>
    Public Sub CreateUserDefinedWaypoint(ByVal Position As clsPosition, ByVal Radial As Double, ByVal Distance As Double)
        Dim WpPos As clsPosition = Position.DistanceCourse(Distance, Radial)
        Dim Item As clsMapItem = NavHelper.CreateUserDefinedWaypoint(WpPos.ToString(clsPosition.PositionFormats.ddmmssN).Replace(" ", ""), WpPos)
        MainMap.NewRouteLine(StartData.RouteObjects, LastRoutePosition(), Item, True)
        MainMap.UpdateMap(StartData.RouteObjects)
    End Sub

    Private Function LastRoutePosition() As clsPosition
        Dim Items = StartData.RouteObjects.Items
        If Items IsNot Nothing AndAlso Items.Count > 0 Then Return Items.Last.Position
        Return StartData.ADEP.Position
    End Function

    ''' <summary>The point that the drawing aids and the airway choice start from: the selected one, else the route's last.</summary>
    Private Function RefItem() As clsMapItem
        If Common.CurrentItem IsNot Nothing Then Return Common.CurrentItem
        Dim Items = StartData.RouteObjects.Items
        If Items IsNot Nothing AndAlso Items.Count > 0 Then Return Items.Last
        Return New clsMapItem(StartData.ADEP)
    End Function

    ''' <summary>The navaid or airport of the id; where several share it, the user picks one (frmSelectNav).</summary>
    Private Function FindNav(ByVal Id As String) As clsMapItem
        Dim Points = SelnoTix.Domain.ASNAV.NAVDataHelper.Instance(StartData.NAVDataSet).LoadAllNavaidsByIdentifier(Id, True).ToList()
        If Points.Count > 1 Then
            Using frm As New frmSelectNav With {.PtId = Id}
                frm.SetNAVCycle(StartData.NAVDataSet)
                frm.ShowDialog(Me)
                Points = Points.Where(Function(p) p.PointId = frm.Result).ToList()
            End Using
        End If
        If Points.Count = 0 Then Return Nothing
        Return NavHelper.FindClosestNavMapItem(Id, New clsPosition(Points(0).Position.Latitude, Points(0).Position.Longitude))
    End Function

    Private Sub AddUserGraphic(ByVal Type As String, ByVal Position As clsPosition, ByVal Radial As Double, ByVal Distance As Double)
        FastroutingData.DataLists.UserGraphics.Add(New clsUserGraphics With {.Type = Type, .Position = Position, .Radial = Radial, .Distance = Distance})
        MainMap.DrawUserGraphics()
        MainMap.Refresh()
    End Sub

    Public Function GetAwysFromNavItem(ByVal Item As clsMapItem) As String
        Return MainMap.GetAwysFromNavItem(Item)
    End Function

    Public Sub ClearActions()
        Actions.Clear()
    End Sub

    Public Function LoadUDWP(ByVal User As ASInterfaces.UserInterfaces.IUser) As List(Of clsMapItem)
        Return MainMap.LoadUDWP(User)
    End Function

    Public Sub LoadSIDSTARAvlb(ByVal ADEP As clsAPT, ByVal DEST As clsAPT)
        MainMap.LoadSIDSTARAvlb(ADEP, DEST)
    End Sub

    ''' <summary>While on, a click on the map picks the nearest point for the via / not-via dialog.</summary>
    Public Sub SetAutorouteViaNotVia(ByVal PickOnMap As Boolean)
        PickViaNotVia = PickOnMap
    End Sub

    ''' <summary>Marks the points of the via or not-via list on the map.</summary>
    Public Sub UpdateAutorouteViaNotViaList(ByVal Type As String)
        For Each Item As clsMapItem In If(Type.ToUpper = "VIA", AutorouteViaList, AutorouteNotViaList)
            MainMap.NewBullsEye(Item.Position, Type.ToUpper & " " & Item.Id)
        Next
        MainMap.Refresh()
    End Sub
#End Region

#Region "Map events"
    Private Sub RouteGrid_GridMouseDblClick(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal Row As Integer, ByVal Col As Integer) Handles RouteGrid.GridMouseDblClick
        Try
            Dim Item As clsMapItem = RouteData.GetRouteListItem(StartData.RouteObjects, Row)
            If Item IsNot Nothing Then ShowItemOnMap(Item)
        Catch ex As Exception
            ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>An arrow moves the map a quarter of its height that way.</summary>
    Private Sub Arrow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles arwUp.Click, arwDown.Click, arwLeft.Click, arwRight.Click
        Try
            Dim Direction As Map.MapDirection = If(sender Is arwUp, Map.MapDirection.Up, If(sender Is arwDown, Map.MapDirection.Down, If(sender Is arwLeft, Map.MapDirection.Left, Map.MapDirection.Right)))
            MainMap.MoveMap(Direction, MapData.LatGrader / 4)
            RedrawMap()
        Catch ex As Exception
            ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub OnMapAction(ByVal strAction As String)
        Actions.Add(strAction)
        SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(GetType(frmMain)).Info(strAction)
        lblAction.Text = strAction
        RaiseEvent MapAction(strAction)
    End Sub

    Private Sub MainMap_Map_Action(ByVal Action As String) Handles MainMap.Map_Action
        OnMapAction(Action)
    End Sub

    ''' <summary>Each point added to the route gets its row in the route data set: the airway to it ("DCT" for a direct line) and its level.</summary>
    Private Sub MainMap_Map_RouteObjectAdded(ByVal Item As clsMapItem) Handles MainMap.Map_RouteObjectAdded
        RouteData.AddToRouteDS(StartData.RouteDataSet, If(Airway = "", "DCT", Airway), Item.Id, CStr(If(Item.Flightlevel > 0, Item.Flightlevel, StartData.FlightLevel)),
                               CStr(If(Item.ATCFlightlevel > 0, Item.ATCFlightlevel, StartData.ATCFlightLevel)), 0, Item.CurrentCruiseTable)
    End Sub

    Private Sub MainMap_Map_Clicked(ByVal Pos As clsPosition, ByVal e As MouseEventArgs) Handles MainMap.Map_Clicked
        Try
            If Not PickViaNotVia Then Exit Sub
            Dim Item As clsMapItem = NavHelper.FindClosestNavWithinRangeFromNAV2(Pos, MainMap.FindPointOffset)
            If Item IsNot Nothing Then RaiseEvent AutorouteViaNotViaItemSelected(Item)
        Catch ex As Exception
            ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Closing the window in normal mode hands the route on the map back to the program that started
    ''' FastRouting: OutputDir\ATCOUT.PPS, one line "ATC route, level, SID, STAR, distance, target level
    ''' reached" (the level is still the one FastRouting was started with). An airway's points are
    ''' written as the airway and the point where it is left; the airports are left out.
    ''' </summary>
    Private Sub WriteATCOut()
        Dim DS As DataSet = StartData.RouteDataSet
        Dim Tokens As New List(Of String)
        For i As Integer = 0 To RouteData.GetRouteObjectsCount(DS) - 1
            Dim Awy As String = RouteData.GetRouteListAWY(DS, i)
            Dim Point As String = RouteData.GetRouteListName(DS, i)
            If Point = StartData.StrAdep OrElse Point = StartData.StrDest OrElse (Awy <> "DCT" AndAlso RouteData.GetRouteListAWY(DS, i + 1) = Awy) Then Continue For
            Tokens.Add(If(Awy = "DCT", Point, Awy & " " & Point))
        Next
        Dim Sid As clsMapItem = RouteData.GetRouteListItem(DS, StartData.RouteObjects, "first")
        Dim Star As clsMapItem = RouteData.GetRouteListItem(DS, StartData.RouteObjects, "lastbutone")
        IO.File.WriteAllText(IO.Path.Combine(StartData.OutputDir, "ATCOUT.PPS"), String.Join(", ", String.Join(" ", Tokens), StartData.FlightLevel,
                             If(Sid.Type = MapItemType.Sid, Sid.Id, ""), If(Star IsNot Nothing AndAlso Star.Type = MapItemType.Star, Star.Id, ""),
                             MainMap.CalcRouteDistance(StartData.RouteObjects), (StartData.FlightLevel = StartData.OrigFlightLevel).ToString.ToUpper))
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Application.Exit below raises this event again for this window, which is closing already.
        If e.CloseReason = CloseReason.ApplicationExitCall Then Exit Sub
        Try
            If StartData.StartUpMode = FastroutingMode.Normal AndAlso StartData.RouteObjects.Count() > 0 AndAlso Not String.IsNullOrEmpty(StartData.OutputDir) Then WriteATCOut()
        Catch ex As Exception
            ErrorHandler.CatchError(ex)
        End Try
        If Me.WindowState = FormWindowState.Normal Then
            My.Settings.MainFormSize = Me.Size
            My.Settings.MainFormLocation = Me.Location
            My.Settings.Save()
        End If
        ' Shown modally inside the planning program (StartInProcess), closing ends only this window.
        If Not Me.Modal Then Application.Exit()
    End Sub
#End Region

#Region "Menu"
    Private Sub mnuVia_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuVia.Click, mnuNotVia.Click
        Dim frm As New frmAutorouteAddNew
        frm.Type = If(sender Is mnuVia, "VIA", "NOTVIA")
        frm.Show(Me)
    End Sub

    Private Sub mnuAirwayInfo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAirwayInfo.Click
        Dim frm As New frmAirwayInfo
        frm.Show(Me)
    End Sub

    Private Sub mnuCommonAwy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuCommonAwy.Click
        Dim frm As New frmCommonAwy
        frm.Show(Me)
    End Sub

    ''' <summary>Find shows the point on the map; Find and select (Yes) also makes it the selected point.</summary>
    Private Sub mnuFindNav_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuFindNav.Click
        Try
            Using frm As New frmFindNAV
                Dim Answer As DialogResult = frm.ShowDialog(Me)
                Dim Id As String = frm.txtNAVId.Text.Trim.ToUpper
                If Answer = DialogResult.Cancel OrElse Id = "" Then Exit Sub
                Dim Item As clsMapItem = FindNav(Id)
                If Item Is Nothing Then
                    OnMapAction("Not found: " & Id)
                    Exit Sub
                End If
                ShowItemOnMap(Item)
                If Answer = DialogResult.Yes Then Common.CurrentItem = Item
            End Using
        Catch ex As Exception
            ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>Draws the chosen one of the airways through the selected point.</summary>
    Private Sub mnuSelectAirway_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuSelectAirway.Click
        Try
            Using frm As New frmSelectAirway
                For Each Id As String In GetAwysFromNavItem(RefItem()).Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)
                    Dim Airway As clsAirWay = MainMap.FindAirway(Id, StartData.FlightLevel, StartData.LoadTacanRoutes)
                    If Airway IsNot Nothing Then frm.cmbAwyId.Items.Add(Airway)
                Next
                If frm.ShowDialog(Me) = DialogResult.OK AndAlso frm.Result IsNot Nothing Then DrawAirway(frm.Result)
            End Using
        Catch ex As Exception
            ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub mnuRoutes_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuRoutes.Click
        Using frm As New frmRoutes With {.Routes = FoundRoutes}
            frm.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>The checked points of the route become the auto-route's via points.</summary>
    Private Sub mnuViaFromRoute_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuViaFromRoute.Click
        Using frm As New frmSelectRouteItems
            frm.RouteObjects = StartData.RouteObjects.Items
            frm.SelectedItems = AutorouteViaList.Select(Function(i) i.Id).ToList()
            If frm.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            Dim Checked = frm.chkRouteItems.CheckedItems.Cast(Of String)().ToList()
            AutorouteViaList.Clear()
            AutorouteViaList.AddRange(StartData.RouteObjects.Items.Where(Function(i) Checked.Contains(i.Id)))
            UpdateAutorouteViaNotViaList("VIA")
        End Using
    End Sub

    ''' <summary>The network manager's routes for the flight (the CFMU route service); the chosen one replaces the route.</summary>
    Private Sub mnuCFMURouteAssistance_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuCFMURouteAssistance.Click
        Try
            ' The service at the endpoint of the program's settings.
            WebServiceFactoryFacade.RegisterCFMURouteService()
            Dim Reply = WebServiceFactoryFacade.GetCFMURouteService().GetCFMURoutes(New CFMURouteServiceReference.CFMURouteRequest With {
                .CustomerName = StartData.CurrentUser.CurrentAccount.Name, .DepartureIcao = StartData.StrAdep, .DestinationIcao = StartData.StrDest,
                .AircraftIcaoType = StartData.ACFTType, .FlightLevel = StartData.FlightLevel, .CruiseSpeedInKnots = StartData.Speed, .DepartureTime = StartData.STDDate})
            Dim Result As New RouteAssistanceResult
            For Each Route In If(Reply.Routes, {})
                Result.AddRoute(New frmCFMURouteAssistance.NMRouteViewItem With {.Route = Route.ATCRoute, .Length = Route.Distance})
            Next
            Result.AddError(Reply.ErrorMessage)
            Using frm As New frmCFMURouteAssistance With {.Result = Result}
                If frm.ShowDialog(Me) = DialogResult.OK AndAlso frm.SelectedRoute IsNot Nothing Then ReplaceRoute(frm.SelectedRoute.Route)
            End Using
        Catch ex As Exception
            ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>The drawing aids, from the selected point (else the route's last); each stays open for more.</summary>
    Private Sub mnuDraw_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuDrawRadial.Click, mnuDrawArc.Click, mnuDrawUDWP.Click
        Dim Item As clsMapItem = RefItem()
        If sender Is mnuDrawRadial Then
            Using frm As New frmDrawRadial With {.RefItem = Item, .ItemId = Item.Id}
                frm.ShowDialog(Me)
            End Using
        ElseIf sender Is mnuDrawArc Then
            Using frm As New frmDrawArc With {.RefItem = Item, .ItemId = Item.Id}
                frm.ShowDialog(Me)
            End Using
        Else
            Using frm As New frmDrawUsrDefinedWaypoint With {.RefItem = Item, .ItemId = Item.Id}
                frm.ShowDialog(Me)
            End Using
        End If
    End Sub

    Private Sub mnuUDWP_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuUDWP.Click
        Using frm As New frmCreateUserDefinedWaypoint
            frm.Pos = LastRoutePosition()
            If frm.ShowDialog(Me) = DialogResult.OK AndAlso frm.Pos IsNot Nothing Then CreateUserDefinedWaypoint(frm.Pos, 0, 0)
        End Using
    End Sub

    Private Sub mnuFlightLevel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuFlightLevel.Click
        Using frm As New frmSelectFlightLevel
            frm.CurrentFL = StartData.FlightLevel
            If frm.ShowDialog(Me) = DialogResult.OK Then StartData.FlightLevel = frm.CurrentFL
        End Using
    End Sub

    Private Sub mnuShowItems_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuShowItems.Click
        Using frm As New frmShowItems
            If frm.ShowDialog(Me) = DialogResult.OK Then RedrawMap()
        End Using
    End Sub

    Private Sub mnuRestrAreas_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuRestrAreas.Click
        Using frm As New frmShowRestrAreaTypes
            If frm.ShowDialog(Me) = DialogResult.OK Then MainMap.Refresh()
        End Using
    End Sub

    Private Sub mnuWXNotam_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuWXNotamDep.Click, mnuWXNotamDest.Click
        ' The dialog's services, at the endpoints of the program's settings.
        SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.RegisterWXDataService()
        SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.RegisterEROPSAltsSpecifierService()
        Dim frm As New frmAPTWXNotam
        frm.User = StartData.CurrentUser
        frm.APTId = If(sender Is mnuWXNotamDep, StartData.StrAdep, StartData.StrDest)
        frm.Show(Me)
    End Sub

    Private Sub mnuActions_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuActions.Click
        Dim frm As New frmShowActions
        frm.lstActions.DataSource = Actions.ToList
        frm.Show(Me)
    End Sub

    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub
#End Region
End Class
