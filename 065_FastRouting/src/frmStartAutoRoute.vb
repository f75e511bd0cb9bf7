' Runs an automatic route search on a background worker while showing its progress and status.
' Load records the layout, sizes the progress bar to the great-circle route distance, subscribes
' to the main form's MapAction messages and starts AutorouteBackgroundWorker. DoWork builds a
' clsAutorouteStartData from FastroutingData and main-form lists, converts it to the wrapper input
' and runs AutoGen, either as an open search or to ToItem. Its Finally raises CloseForm_Event,
' whose handler closes the form on the UI thread. AutoGen's events are marshalled to the UI thread
' through Invoke, and callers read the result afterwards through GetShortestRoute.
Imports System.ComponentModel
Imports System.Threading
Imports SelnoTix.Domain
Imports SelnoTix.Domain.ASFlight.Mediator
Imports SelnoTix.Domain.ASRoute
Imports SelnoTix.Legacy
Imports SelnoTix.Legacy.AutoFastroutingWrapper
Imports SelnoTix.Legacy.AutoFastroutingWrapper.Converter
Imports SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.NavigationDatabase.Entity
Imports SelnoTix.NavigationDatabase.Interfaces
Imports SelnoTix.Utility
Imports SelnoTix.Utility.ASErrorHandling
Imports SelnoTix.Utility.ASGeometry.Coordinates
Imports SelnoTix.Utility.ASIoUtility
Imports SelnoTix.Utility.TalnoRex
Imports ASInterfaces.UserInterfaces
Imports AutorouteClasses
Imports SelnoTix.NavigationDatabase.Route
Imports PPSData

Public Class frmStartAutoRoute

    ''' <summary>
    ''' Created anew on the worker thread in each DoWork run, so its Autoroute_Action and
    ''' Autoroute_RouteFound events fire on that thread; the handlers below re-invoke themselves on
    ''' the UI thread. It stays Nothing until a search starts, which GetShortestRoute checks.
    ''' </summary>
    Public WithEvents AutoGen As AutoFastroutingGenerator

    ''' <summary>
    ''' Set in Load from clsMain.MainForm; DoWork writes AutorouteDistance through it, so Load has
    ''' to run before the worker starts.
    ''' </summary>
    Private Frm As frmMain

    ''' <summary>
    ''' Set by the caller before the form loads; when it is Nothing, DoWork runs an open AutoRoute
    ''' search, otherwise AutoRouteToWaypoint with this item converted to the end point.
    ''' </summary>
    Public ToItem As clsMapItem

    ''' <summary>
    ''' Replaced in Load by the great-circle route distance passed through CInt, which rounds, so
    ''' 1234.6 gives a maximum of 1235.
    ''' </summary>
    Private ProgressMaxValue As Integer = 100

    ''' <summary>
    ''' Raised on the UI thread with each action message from AutoGen, so listeners of this form can
    ''' update controls directly.
    ''' </summary>
    Public Event Autoroute_Action(ByVal strAction As String)

    Public Delegate Sub ActionDelegate(ByVal strAction As String)

    Private Delegate Sub Autoroute_Autoroute_ActionDelegate(ByVal strAction As String)

    Private Delegate Sub Autoroute_Autoroute_RouteFoundDelegate(ByVal Route As IAutoFastroutingWrapperRoute)

    Private Delegate Sub CloseFormDelegate()

    ''' <summary>
    ''' Shared by every instance of the form and emptied at the start of each DoWork run.
    ''' </summary>
    Private Shared ReadOnly Routes As New List(Of clsRoute)

    ''' <summary>
    ''' Captured in Load together with BtnCancelTop so btnExpand_Click can restore the collapsed
    ''' layout exactly.
    ''' </summary>
    Private OrigHeight As Integer

    Private BtnCancelTop As Integer

    ''' <summary>
    ''' Raised from the worker thread in DoWork's Finally; CloseForm handles it and moves the close
    ''' onto the UI thread.
    ''' </summary>
    Private Event CloseForm_Event()

    ''' <summary>
    ''' Passed unchanged to whichever of AutoRoute or AutoRouteToWaypoint DoWork calls, together
    ''' with ReloadSegments.
    ''' </summary>
    Public LimitSetting As AutorouteLimitSetting
    Public ReloadSegments As Boolean

    Private m_CurrentUser As IUser

    ''' <summary>
    ''' Loaded lazily from PPS2CBSettings on first read and cached; a value set before the search
    ''' replaces it. It feeds the wrapper user, the account identifier and the per-user SID and STAR
    ''' closures.
    ''' </summary>
    Public Property CurrentUser() As IUser
        Get
            If m_CurrentUser Is Nothing Then m_CurrentUser = PPS2CBSettings.GetCurrentUser()
            Return m_CurrentUser
        End Get
        Set(ByVal value As IUser)
            m_CurrentUser = value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Called on the worker thread through CloseForm_Event; Invoke re-enters this method on the UI
    ''' thread, where Close may run. The Visible check skips the close when Cancel has already
    ''' closed the form.
    ''' </summary>
    Private Sub CloseForm() Handles Me.CloseForm_Event
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New CloseFormDelegate(AddressOf CloseForm))
            Else
                If Me.Visible Then Me.Close()
            End If
        Catch ex As Exception
            'Do nothing, Allready closed the form
        End Try
    End Sub

    Private Sub frmStartAutoRoute_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' The main form outlives this dialog: a later search's MapAction is not for it.
            RemoveHandler CType(clsMain.MainForm, frmMain).MapAction, AddressOf Action
            ' Hides the bar and resets it to zero; any failure here is ignored because the form is
            ' closing regardless.
            FinalizeProgress()
        Catch ex As Exception
            'Do nothing
        End Try
    End Sub

    Private Sub frmStartAutoRoute_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Shared flags are reset first so a cancel left over from an earlier search does not
            ' stop this one.
            AutorouteShared.Cancelled = False
            AutorouteShared.RaiseActionEvents = True
            Me.Visible = True
            ' Height and Cancel position are recorded before any expand, as btnExpand_Click's
            ' collapse branch restores them.
            OrigHeight = Me.Height
            BtnCancelTop = btnCancel.Top
            If FastroutingData.StartData.Debug Then
                btnExpand.Visible = True
            Else
                btnExpand.Visible = False
            End If
            Me.CenterToScreen()
            Frm = CType(clsMain.MainForm, frmMain)

            ' The bar's scale follows the route distance, and IncreaseProgress approaches this
            ' maximum in steps.
            ProgressMaxValue = CInt(FastroutingData.StartData.GCRouteDistance)
            InitProgress()

            ' The handler is attached before the worker starts so status messages sent during the
            ' search already reach StatusBarPanel1.
            AddHandler CType(clsMain.MainForm, frmMain).MapAction, AddressOf Action
            AutorouteBackgroundWorker.RunWorkerAsync()
            TestCancelBackgroundWorker.RunWorkerAsync()

        Catch ex As Exception
            Call ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reached from the main form's MapAction, possibly on the worker thread; Invoke blocks that
    ''' thread until this method has run again on the UI thread and set the status text.
    ''' </summary>
    Private Sub Action(ByVal strAction As String)
        If Me.InvokeRequired Then
            Me.Invoke(New ActionDelegate(AddressOf Action), strAction)
        Else
            StatusBarPanel1.Text = strAction
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            ' CancelAsync only sets CancellationPending, which ProgressTimer_Tick reads; DoEvents
            ' lets queued window messages run before and after the request.
            Application.DoEvents()
            AutorouteBackgroundWorker.CancelAsync()
            Application.DoEvents()
            If Me.Visible Then Me.Close()
        Catch ex As Exception
            Call ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub btnCancel_KeyDown(ByVal sender As System.Object, _
    ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnCancel.KeyDown
        Try
            ' Pause or Escape while Cancel has focus acts exactly like clicking it.
            Select Case e.KeyCode
                Case Keys.Pause, Keys.Escape
                    btnCancel.PerformClick()
            End Select
        Catch ex As Exception
            Call ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps, in order, the waypoints whose PointId equals the Number of each clsNAVItem on the
    ''' list. Items that are not NAV items, have a Number of zero or less, or match no waypoint are
    ''' dropped silently, so the result can be shorter than the input.
    ''' </summary>
    Private Function ConvertToPointList(autorouteStartData As clsAutorouteStartData, mapItemList As List(Of clsMapItem)) As List(Of IPoint)
        Dim pointList As New List(Of IPoint)

        For Each mapItem As clsMapItem In mapItemList
            If Not mapItem.Item Is Nothing AndAlso TypeOf mapItem.Item Is clsNAVItem Then
                Dim navItem As clsNAVItem = DirectCast(mapItem.Item, clsNAVItem)
                If navItem.Number > 0 Then
                    ' The repository's waypoint list is fetched again for each map item.
                    Dim point As IPoint = GetNAVRepository(autorouteStartData).GetAllWaypoints(True).FirstOrDefault(Function(w) w.PointId = navItem.Number)
                    If Not point Is Nothing Then pointList.Add(point)
                End If
            End If
        Next mapItem

        Return pointList
    End Function

    ''' <summary>
    ''' Forwards AutoGen's messages on the UI thread: re-raised as this form's Autoroute_Action and
    ''' inserted at the top of lstStatus, so the newest line shows first.
    ''' </summary>
    Private Sub Autoroute_Autoroute_Action(ByVal strAction As String) Handles AutoGen.Autoroute_Action
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New Autoroute_Autoroute_ActionDelegate(AddressOf Autoroute_Autoroute_Action), strAction)
            Else
                RaiseEvent Autoroute_Action(strAction)
                ' A failure adding to the list is ignored so the event above has already been
                ' raised regardless.
                Try
                    lstStatus.Items.Insert(0, strAction)
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
            Call ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the bar to zero with the current maximum and takes one step at once; with a maximum
    ''' of 1000 the bar opens at 100.
    ''' </summary>
    Private Sub InitProgress()
        Try
            ProgressBar1.Visible = True
            ProgressBar1.Maximum = ProgressMaxValue
            ProgressBar1.Value = 0
            IncreaseProgress()
        Catch ex As Exception
            Call ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub FinalizeProgress()
        Try
            ProgressBar1.Value = 0
            ProgressBar1.Visible = False
        Catch ex As Exception
            Call ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only updates the label text; Refresh repaints at once so the message shows while the search
    ''' keeps optimizing. Exceptions are ignored.
    ''' </summary>
    Private Sub Autoroute_Autoroute_RouteFound(ByVal Route As IAutoFastroutingWrapperRoute) Handles AutoGen.Autoroute_RouteFound
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New Autoroute_Autoroute_RouteFoundDelegate(AddressOf Autoroute_Autoroute_RouteFound), Route)
            Else
                lblRoute.Text = "Route found. Optimizing...."
                Me.Refresh()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each call adds a tenth of the remaining gap, so the bar slows down and never fills: with a
    ''' maximum of 1000 it shows 100, 190, 271. CInt rounds to even, so a gap of 5 adds 0.5, which
    ''' rounds to 0, and the bar stops 5 short.
    ''' </summary>
    Private Sub IncreaseProgress()
        Try
            ProgressBar1.Value += CInt(((ProgressMaxValue - ProgressBar1.Value) * 0.1))
        Catch ex As Exception
            Call ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the debug status list: "+" grows the form by 500 and moves Cancel and Next down by
    ''' the same amount, while "-" restores the height and Cancel position recorded in Load and
    ''' hides the list and Next.
    ''' </summary>
    Private Sub btnExpand_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExpand.Click
        Const lstStatusHeight As Integer = 500
        Try
            If btnExpand.Text = "+" Then
                Me.Height += lstStatusHeight
                lstStatus.Visible = True
                ' Computed before Cancel moves: with a grown height of 700, Cancel at 150 and the
                ' list at 100 the list gets 700 - 150 - 100 - 50 = 400.
                lstStatus.Height = Me.Height - btnCancel.Top - lstStatus.Top - 50
                btnCancel.Top += lstStatusHeight
                btnNext.Visible = True
                btnNext.Top += lstStatusHeight
                btnExpand.Text = "-"
            Else
                btnCancel.Top = BtnCancelTop
                btnNext.Top = btnCancel.Top
                btnNext.Visible = False
                lstStatus.Height = btnExpand.Height
                lstStatus.Visible = False
                Me.Height = OrigHeight
                btnExpand.Text = "+"
            End If
        Catch ex As Exception
            Call ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. The Finally raises CloseForm_Event on success, on failure and
    ''' when automatic routing is disabled, so the dialog closes after every run.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles AutorouteBackgroundWorker.DoWork
        Try
            Application.DoEvents()

            ' The shared route list and the main form's distance are cleared before any search, so
            ' a run that fails leaves neither list nor distance from the previous run.
            Routes.Clear()
            Frm.AutorouteDistance = 0.0#
            ' With automatic routing disabled nothing is searched and the form closes straight
            ' away.
            If FastroutingData.Common.EnableAutoRoute Then
                Dim autorouteStartData As clsAutorouteStartData = CreateStartData()
                ' Stored on frmMain so GetShortestRoute can later take ADEP and DEST from the same
                ' start data the search used.
                frmMain.AutoRouteStartData = autorouteStartData

                ' ConvertStartData reads CurrentUser.CurrentAccount, so a user without an account
                ' throws here and ends in the Catch below.
                AutoGen = New AutoFastroutingGenerator(ConvertUser(CurrentUser), ConvertStartData(autorouteStartData))
                ' Must run before the AutoRouteToWaypoint call below, because it sets
                ' StartData.ATCFlightLevel as a side effect. The route is the start of a search from
                ' the selected point only: a search from the departure makes the whole route itself.
                Dim startRouteItems As List(Of AutorouteStartRouteItem) = GetAutorouteStartRouteItems(autorouteStartData)
                If autorouteStartData.FromItem IsNot Nothing Then AutoGen.AddStartRouteItems(startRouteItems)
                ' Both search calls below read the input as set here and on the lines before it.
                AutoGen.AutoFastroutingInput.AllowReturningPseudoWaypoints = True
                If Not autorouteStartData.FromItem Is Nothing Then AutoGen.DebugSegmentIdentifierMatch = autorouteStartData.FromItem.Point.Identifier
                ' ConvertToAutorouteEndItem throws when ToItem matches no waypoint, which also
                ' lands in the Catch and closes the form.
                If ToItem Is Nothing Then
                    AutoGen.AutoRoute(AutoFastroutingConverter.ConvertAutorouteStartItem(autorouteStartData.FromItem), FastroutingData.StartData.FlightLevel, LimitSetting, ReloadSegments)
                Else
                    AutoGen.AutoRouteToWaypoint(AutoFastroutingConverter.ConvertAutorouteStartItem(autorouteStartData.FromItem), AutoFastroutingConverter.ConvertAutorouteEndItem(ConvertToAutorouteEndItem(autorouteStartData, ToItem)), FastroutingData.StartData.FlightLevel, FastroutingData.StartData.ATCFlightLevel, LimitSetting, ReloadSegments)
                End If
            End If
        Catch ex As Exception
            Call ErrorHandler.ErrorHandler.CatchError(ex)
        Finally
            RaiseEvent CloseForm_Event()
        End Try
    End Sub

    ''' <summary>
    ''' Builds one start item per route object, in order; the loop index also selects the matching
    ''' RouteDataSet row for flight level, ATC level and airway, so both must list the route in the
    ''' same order. No route objects gives an empty list.
    ''' </summary>
    Private Function GetAutorouteStartRouteItems(autorouteStartData As clsAutorouteStartData) As List(Of AutorouteStartRouteItem)
        Dim startRouteItems As New List(Of AutorouteStartRouteItem)
        If FastroutingData.StartData.RouteObjects Is Nothing OrElse FastroutingData.StartData.RouteObjects.Count() = 0 Then Return startRouteItems

        For index As Integer = 0 To FastroutingData.StartData.RouteObjects.Count() - 1
            Dim routeItem = FastroutingData.StartData.RouteObjects.Items(index)
            Dim pointId As Integer = routeItem.Number
            ' A position entry without a point number is matched by exact position against the
            ' waypoints. With several candidates the one whose name contains both whole-degree
            ' values wins: at 52.7 and -13.2 the name must contain "52" and "13". Without a match
            ' pointId stays 0.
            If pointId = 0 AndAlso clsPosition.IsPosition(routeItem.Id) Then
                Dim pointList As List(Of IPoint) = GetNAVRepository(autorouteStartData).GetAllWaypoints(False).Where(Function(wp) ArePositionsEqual(wp.Position, routeItem.Position)).ToList()
                If pointList.Any Then
                    Dim point As IPoint = Nothing
                    If pointList.Count = 1 Then
                        point = pointList.First()
                    Else
                        Dim latitute As String = CStr(CInt(Math.Floor(Math.Abs(routeItem.Position.Latitude))))
                        Dim longitude As String = CStr(CInt(Math.Floor(Math.Abs(routeItem.Position.Longitude))))
                        point = pointList.FirstOrDefault(Function(n) n.Name.Contains(latitute) AndAlso n.Name.Contains(longitude))
                    End If
                    If Not point Is Nothing Then
                        pointId = point.PointId
                    End If
                End If
            End If
            ' A SID entry is replaced by its last point and that point's NAV number, so the route
            ' continues from the end of the SID; this overrides any number found above.
            If routeItem.Type = MapItemType.ItemSID Then
                Dim sidPoint As clsSidPoint = DirectCast(routeItem.Item, clsSidData).LastPoint()
                routeItem = New clsMapItem(sidPoint)
                pointId = sidPoint.NAVNumber
            End If
            Dim routeFlightLevel As Integer = FastroutingData.RouteData.GetRouteFlightLevel(FastroutingData.StartData.RouteDataSet, index)
            ' Overwritten on every pass, so after the loop it holds the ATC level of the last
            ' route entry.
            FastroutingData.StartData.ATCFlightLevel = FastroutingData.RouteData.GetRouteATCFlightLevel(FastroutingData.StartData.RouteDataSet, index)
            Dim airwayId As String = FastroutingData.RouteData.GetRouteAirway(FastroutingData.StartData.RouteDataSet, index)
            Dim connectionType As String = "DCT"

            ' A non-DCT airway gives "AWY"; a DCT leg drawn in the route airway colour gives
            ' "SRS"; any other DCT leg stays "DCT".
            If airwayId = "DCT" Then
                If routeItem.Color.ToArgb = Colors.RouteLineAWYColor.ToArgb Then connectionType = "SRS"
            Else
                connectionType = "AWY"
            End If

            ' Only NAV items carry a FIR; other items pass an empty identifier.
            Dim firIdentifier As String = String.Empty
            If Not routeItem.Item Is Nothing AndAlso TypeOf (routeItem.Item) Is clsNAVItem Then
                firIdentifier = CType(routeItem.Item, clsNAVItem).FIR
            End If
            ' An item counts as user defined when it is a route point or when no point number
            ' could be found.
            startRouteItems.Add(New AutorouteStartRouteItem() With
                {
                    .Identifier = routeItem.Id,
                    .Latitude = routeItem.Position.Latitude,
                    .Longitude = routeItem.Position.Longitude,
                    .PointId = pointId,
                    .Flightlevel = routeFlightLevel,
                    .AirwayId = airwayId,
                    .ConnectionType = connectionType,
                    .IsPointUserDefined = routeItem.Type = MapItemType.ItemRoutePoint OrElse pointId = 0,
                    .FirIdentifier = firIdentifier
                })
        Next

        Return startRouteItems
    End Function

    ''' <summary>
    ''' Either side Nothing gives False; otherwise the first position is wrapped in a clsPosition
    ''' and compared with clsPosition.Equals, with whatever tolerance that applies.
    ''' </summary>
    Private Function ArePositionsEqual(position1 As ISphericalCoordinate, position2 As clsPosition) As Boolean
        If position1 Is Nothing OrElse position2 Is Nothing Then Return False
        Dim clsPosition As New clsPosition(position1.Latitude, position1.Longitude)
        If position2.Equals(clsPosition) Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function CreateStartData() As clsAutorouteStartData
        ' The navigation database is chosen by the NAVDataSet setting, and the same connection
        ' string later selects the repository in GetNAVRepository.
        Dim navDatabaseConnectionString As String = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetNAV2ConnectionString(FastroutingData.StartData.NAVDataSet)
        ' The current and original map corners start from the same map positions.
        Dim autorouteStartData = New clsAutorouteStartData(navDatabaseConnectionString, FastroutingData.StartData.ADEP, FastroutingData.StartData.DEST, FastroutingData.StartData.DistCalcMethod, FastroutingData.StartData.Speed, FastroutingData.StartData.DrawWeekendRoutes, FastroutingData.StartData.LoadNAT) With
            {
                .MaxRouteDistFactor = FastroutingData.StartData.AutorouteMaxRouteDistFactor,
                .MaxCourseDiff = FastroutingData.StartData.AutorouteMaxCourseDiff,
                .StarArrDist = FastroutingData.StartData.AutorouteStarArrDist,
                .ArrDist = FastroutingData.StartData.AutorouteArrDist,
                .Debug = FastroutingData.StartData.Debug,
                .UseLowerAwysNearDest = FastroutingData.StartData.AutorouteUseLowerAwysNearDest,
                .STD = FastroutingData.StartData.STDDate,
                .BottomLeftPosition = FastroutingData.MapData.BottomLeftPosition,
                .OrigBLPos = FastroutingData.MapData.BottomLeftPosition,
                .TopRightPosition = FastroutingData.MapData.TopRightPosition,
                .OrigTRPos = FastroutingData.MapData.TopRightPosition,
                .Flightlevel = FastroutingData.StartData.FlightLevel,
                .CDR2Closed = FastroutingData.StartData.CDR2Closed,
                .ACFTType = FastroutingData.StartData.ACFTType,
                .PACOTSSRSList = FastroutingData.DataLists.PACOTSSRSList
            }

        ' No current item, or the departure airport itself, leaves FromItem as Nothing, which
        ' makes the search start at the departure.
        If FastroutingData.Common.CurrentItem Is Nothing Then
            autorouteStartData.FromItem = Nothing
        ElseIf FastroutingData.Common.CurrentItem.Id = FastroutingData.StartData.ADEP.Id Then
            autorouteStartData.FromItem = Nothing
        Else
            ' Can throw when the current item matches no waypoint; DoWork's Catch then reports it.
            autorouteStartData.FromItem = ConvertToAutorouteStartItem(autorouteStartData, FastroutingData.Common.CurrentItem)
        End If
        ' Via and not-via lists come from the main form's map selections and are kept as waypoints
        ' until ConvertStartData reduces them to point ids.
        autorouteStartData.ViaList = New List(Of IPoint)(ConvertToPointList(autorouteStartData, frmMain.AutorouteViaList))
        autorouteStartData.NotViaList = New List(Of IPoint)(ConvertToPointList(autorouteStartData, frmMain.AutorouteNotViaList))
        'Autoroute Ask and other windows clean up "," replacing with "/" compressing multiple "/" wich contains no identifier
        Dim avoidFir As String = FastroutingData.StartData.AvoidFIR.ToUpperInvariant.Replace(" ", "/")
        avoidFir = avoidFir.Replace(",", "/")
        ' "lfff, egtt" becomes "LFFF,/EGTT", then "LFFF//EGTT", and the loop leaves "LFFF/EGTT"; a
        ' leading or trailing slash stays.
        Do While avoidFir.Contains("//")
            avoidFir = avoidFir.Replace("//", "/")
        Loop
        avoidFir = avoidFir

        autorouteStartData.AvoidFIR = avoidFir
        autorouteStartData.WXDirectoryPath = CType(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.WXDataPath, ASPath).Path
        autorouteStartData.MetDirectoryPath = CType(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.METDataPath, ASPath).Path

        ' Each of the two calls reloads SID and STAR availability on the main form before
        ' filtering.
        autorouteStartData.NoUseSidList = GetNoUseSids()
        autorouteStartData.NoUseStarList = GetNoUseStars()

        autorouteStartData.UDWPList = GetUDWPList()

        Return autorouteStartData
    End Function


    ''' <summary>
    ''' Reloads the current user's user-defined waypoints on the main form, then keeps the non-null
    ''' entries whose item is a clsUDWP; an empty or missing list gives an empty result.
    ''' </summary>
    Private Function GetUDWPList() As List(Of clsUDWP)
        CType(clsMain.MainForm, frmMain).LoadUDWP(CurrentUser)
        Dim listOfUDWP As New List(Of clsUDWP)
        If FastroutingData.DataLists.UDWPList Is Nothing OrElse Not FastroutingData.DataLists.UDWPList.Any Then Return listOfUDWP
        For Each item In FastroutingData.DataLists.UDWPList.Where(Function(i) Not i Is Nothing AndAlso TypeOf i.Item Is clsUDWP)
            Dim udwp = CType(item.Item, clsUDWP)
            listOfUDWP.Add(udwp)
        Next
        Return listOfUDWP
    End Function

    ''' <summary>
    ''' Collects closed STARs at the destination from two sources. CSV closures must match DEST, the
    ''' aircraft type and the estimated arrival time, be closed, and either name no other airport or
    ''' name the departure. The user's own no-use STARs for DEST are then added without an enroute
    ''' point. Duplicates are kept.
    ''' </summary>
    Private Function GetNoUseStars() As List(Of AutorouteProcedureIdentifier)
        CType(clsMain.MainForm, frmMain).LoadSIDSTARAvlb(FastroutingData.StartData.ADEP, FastroutingData.StartData.DEST)
        Dim noUseStars As New List(Of AutorouteProcedureIdentifier)
        If FastroutingData.DataLists.SIDSTARCSVList Is Nothing OrElse Not FastroutingData.DataLists.SIDSTARCSVList.Any Then Return noUseStars

        Dim estimatedArrivalTime As DateTime = GetEstimatedArrivalTime()
        Dim noUseStarClosures = FastroutingData.DataLists.SIDSTARCSVList.Where(
            Function(sidStarClosure) DoesSidStarClosureMatchCriteria(sidStarClosure, FastroutingData.StartData.DEST.Id, estimatedArrivalTime, FastroutingData.StartData.ACFTType) AndAlso Not sidStarClosure.Open).ToList
        For Each closure In noUseStarClosures
            If String.IsNullOrEmpty(closure.FromToAPT) OrElse closure.FromToAPT = FastroutingData.StartData.ADEP.Id Then
                Dim startArrivalProcedureClosure As New AutorouteProcedureIdentifier With {
                        .AirportIdentifier = closure.AptId,
                        .ProcedureIdentifier = closure.SIDSTARId,
                        .EnroutePointIdentifier = closure.PtId
                    }
                noUseStars.Add(startArrivalProcedureClosure)
            End If
        Next
        Dim allNoUseStarsForUser = MSIDSTARAvailabilityManager.GetAllNoUseStarsForUser(CurrentUser)
        If allNoUseStarsForUser Is Nothing OrElse Not allNoUseStarsForUser.ContainsKey(FastroutingData.StartData.DEST.Id) Then Return noUseStars
        Dim noUseStarsForAirport = allNoUseStarsForUser(FastroutingData.StartData.DEST.Id)
        If noUseStarsForAirport Is Nothing OrElse Not noUseStarsForAirport.Any Then Return noUseStars
        ' Every inner list of the airport's entries contributes; empty identifiers are skipped.
        For Each list In noUseStarsForAirport.Values
            For Each closureIdentifier In list
                If Not String.IsNullOrEmpty(closureIdentifier) Then
                    Dim arrivalProcedureClosure As New AutorouteProcedureIdentifier With {
                    .AirportIdentifier = FastroutingData.StartData.DEST.Id,
                    .ProcedureIdentifier = closureIdentifier
                }
                    noUseStars.Add(arrivalProcedureClosure)
                End If
            Next
        Next
        Return noUseStars
    End Function

    ''' <summary>
    ''' Mirrors GetNoUseStars for departures: CSV closures are tested against ADEP at the scheduled
    ''' departure time and must name no other airport or the destination, then the user's no-use
    ''' SIDs for ADEP are appended without an enroute point.
    ''' </summary>
    Private Function GetNoUseSids() As List(Of AutorouteProcedureIdentifier)
        CType(clsMain.MainForm, frmMain).LoadSIDSTARAvlb(FastroutingData.StartData.ADEP, FastroutingData.StartData.DEST)
        Dim noUseSids As New List(Of AutorouteProcedureIdentifier)
        If FastroutingData.DataLists.SIDSTARCSVList Is Nothing OrElse Not FastroutingData.DataLists.SIDSTARCSVList.Any Then Return noUseSids
        Dim noUseSidClosures = FastroutingData.DataLists.SIDSTARCSVList.Where(
            Function(c) DoesSidStarClosureMatchCriteria(c, FastroutingData.StartData.ADEP.Id, FastroutingData.StartData.STDDate, FastroutingData.StartData.ACFTType) AndAlso Not c.Open).ToList

        For Each closure In noUseSidClosures
            If String.IsNullOrEmpty(closure.FromToAPT) OrElse closure.FromToAPT = FastroutingData.StartData.DEST.Id Then
                Dim departureProcedureClosure As New AutorouteProcedureIdentifier With {
                        .AirportIdentifier = closure.AptId,
                        .ProcedureIdentifier = closure.SIDSTARId,
                        .EnroutePointIdentifier = closure.PtId
                    }
                noUseSids.Add(departureProcedureClosure)
            End If
        Next

        Dim allNoUseSidsForUser = MSIDSTARAvailabilityManager.GetAllNoUseSidsForUser(CurrentUser)
        If allNoUseSidsForUser Is Nothing OrElse Not allNoUseSidsForUser.ContainsKey(FastroutingData.StartData.ADEP.Id) Then Return noUseSids
        Dim noUseSidsForAirport = allNoUseSidsForUser(FastroutingData.StartData.ADEP.Id)
        If noUseSidsForAirport Is Nothing OrElse Not noUseSidsForAirport.Any Then Return noUseSids
        For Each list In noUseSidsForAirport.Values
            For Each closureIdentifier In list
                If Not String.IsNullOrEmpty(closureIdentifier) Then
                    Dim departureProcedureClosure As New AutorouteProcedureIdentifier With {
                    .AirportIdentifier = FastroutingData.StartData.ADEP.Id,
                    .ProcedureIdentifier = closureIdentifier
                }
                    noUseSids.Add(departureProcedureClosure)
                End If
            Next
        Next
        Return noUseSids
    End Function

    ''' <summary>
    ''' Scheduled departure plus a straight-line flying time estimate; the STAR closures are checked
    ''' against this time.
    ''' </summary>
    Private Function GetEstimatedArrivalTime() As DateTime
        Dim estimatedFlyingTimeInMinutes As Double = GetEstimatedFlyingTimeInMinutes()
        Return FastroutingData.StartData.STDDate.AddMinutes(estimatedFlyingTimeInMinutes)
    End Function

    ''' <summary>
    ''' Great-circle distance divided by speed per hour: a distance of 600 at speed 300 gives 600 *
    ''' 60 / 300 = 120 minutes. A speed of zero is replaced by 300 to avoid dividing by zero.
    ''' </summary>
    Private Function GetEstimatedFlyingTimeInMinutes() As Double
        Dim dist As Double = FastroutingData.StartData.ADEP.Position.GCDistanceTo(FastroutingData.StartData.DEST.Position)
        Dim speed As Double = FastroutingData.StartData.Speed
        If speed = 0 Then speed = 300
        Dim spm As Double = 60 / speed
        Return dist * spm
    End Function

    ''' <summary>
    ''' A closure matches only if its airport equals the given one, its aircraft type is empty or
    ''' equal, its days include the date's weekday, and the date lies within the validity range.
    ''' Bounds are inclusive, and an empty or unparsable bound is ignored.
    ''' </summary>
    Private Function DoesSidStarClosureMatchCriteria(sidStarClosure As clsSIDSTARClosure, airportIdentifier As String, dateTimeValue As DateTime, aircraftType As String) As Boolean
        If sidStarClosure Is Nothing Then Return False
        If sidStarClosure.AptId <> airportIdentifier Then Return False

        If Not String.IsNullOrEmpty(sidStarClosure.Toa) AndAlso sidStarClosure.Toa <> aircraftType Then Return False

        If Not DoesDayOfWeekMatchCriteria(sidStarClosure.DOW, dateTimeValue) Then Return False

        Dim validFrom As DateTime = DateTime.MinValue
        If Not String.IsNullOrEmpty(sidStarClosure.ValidFrom) Then
            If DateTime.TryParse(sidStarClosure.ValidFrom, validFrom) Then
                If dateTimeValue < validFrom Then Return False
            End If
        End If

        Dim validTo As DateTime = DateTime.MinValue
        If Not String.IsNullOrEmpty(sidStarClosure.ValidTo) Then
            If DateTime.TryParse(sidStarClosure.ValidTo, validTo) Then
                If dateTimeValue > validTo Then Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' The string lists weekdays as digits, Monday 1 through Sunday 7, so "135" matches Monday,
    ''' Wednesday and Friday. Empty means every day; any character outside '1' to '7' (codes 49 to
    ''' 55), as in "1-5", makes it match no day.
    ''' </summary>
    Private Function DoesDayOfWeekMatchCriteria(daysOfWeek As String, dateTimeValue As DateTime) As Boolean
        If String.IsNullOrEmpty(daysOfWeek) Then Return True
        Dim dayOfWeekAsNumbers As Char() = daysOfWeek.ToCharArray()
        If dayOfWeekAsNumbers.Any(Function(c) Asc(c) < 49 OrElse Asc(c) > 55) Then Return False
        Select Case (dateTimeValue.DayOfWeek)
            Case DayOfWeek.Monday
                Return daysOfWeek.Contains("1")
            Case DayOfWeek.Tuesday
                Return daysOfWeek.Contains("2")
            Case DayOfWeek.Wednesday
                Return daysOfWeek.Contains("3")
            Case DayOfWeek.Thursday
                Return daysOfWeek.Contains("4")
            Case DayOfWeek.Friday
                Return daysOfWeek.Contains("5")
            Case DayOfWeek.Saturday
                Return daysOfWeek.Contains("6")
            Case DayOfWeek.Sunday
                Return daysOfWeek.Contains("7")
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Nothing before a search has run or when no route was found; otherwise the wrapper route is
    ''' converted with ADEP and DEST from the start data that DoWork stored on frmMain.
    ''' </summary>
    Public Function GetShortestRoute() As clsRoute
        If AutoGen Is Nothing Then Return Nothing
        Dim shortestRoute As IAutoFastroutingWrapperRoute = AutoGen.GetShortestRoute()
        If shortestRoute Is Nothing Then Return Nothing Else Return AutoFastroutingConverter.ConvertToFastroutingRoute(frmMain.AutoRouteStartData.ADEP, shortestRoute, frmMain.AutoRouteStartData.DEST)
    End Function

    ''' <summary>
    ''' The base conversion is done by AutoFastroutingConverter; the lists and paths are then set
    ''' here in the wrapper's own types.
    ''' </summary>
    Private Function ConvertStartData(autorouteStartData As clsAutorouteStartData) As IAutoFastroutingWrapperInput
        Dim startData = AutoFastroutingConverter.ConvertAutorouteStartData(autorouteStartData)
        startData.ViaList = GetPointList(autorouteStartData.ViaList)
        startData.NotViaList = GetPointList(autorouteStartData.NotViaList)
        startData.UserWaypoints = GetUserWaypoints(autorouteStartData.UDWPList)
        startData.NoUseSids = GetProcedureIdentifiers(autorouteStartData.NoUseSidList)
        startData.NoUseStars = GetProcedureIdentifiers(autorouteStartData.NoUseStarList)
        startData.MetDirectoryPath = autorouteStartData.MetDirectoryPath
        startData.WXDirectoryPath = autorouteStartData.WXDirectoryPath
        startData.AccountIdentifier = CurrentUser.CurrentAccount.ICAO_ID
        startData.PacotsList = ConvertPacotsData(autorouteStartData.PACOTSSRSList)
        Return startData
    End Function

    ''' <summary>
    ''' Null tracks, failed conversions and tracks left without points are skipped; the last are
    ''' logged at debug level with their identifier.
    ''' </summary>
    Private Function ConvertPacotsData(pacotsSRSList As List(Of clsSRSData)) As List(Of IAutoFastroutingWrapperSRSData)
        Dim pacotsSRSDataList As New List(Of IAutoFastroutingWrapperSRSData)()
        If pacotsSRSList Is Nothing OrElse Not pacotsSRSList.Any() Then Return pacotsSRSDataList
        For Each pacotsSRS In pacotsSRSList
            If pacotsSRS Is Nothing Then Continue For
            Dim pacotsSRSData As IAutoFastroutingWrapperSRSData = ConvertPacotsData(pacotsSRS)
            If pacotsSRSData Is Nothing Then Continue For
            If pacotsSRSData.Points Is Nothing OrElse Not pacotsSRSData.Points.Any() Then
                ASLogManager.Instance.GetLogger(GetType(frmStartAutoRoute)).DebugFormat("Pacots Data: {0} skipped due to missing points", pacotsSRSData.Identifier)
            Else
                pacotsSRSDataList.Add(pacotsSRSData)
            End If
        Next
        Return pacotsSRSDataList
    End Function

    ''' <summary>
    ''' The source's IsMNPSTrack flag becomes the wrapper's IsOTSTrack.
    ''' </summary>
    Private Function ConvertPacotsData(pacotsSRS As clsSRSData) As IAutoFastroutingWrapperSRSData
        If pacotsSRS Is Nothing Then Return Nothing
        Return New AutoFastroutingSRSData With {
                .Identifier = pacotsSRS.Identifier,
                .SRSId = pacotsSRS.SRSId,
                .IsOTSTrack = pacotsSRS.IsMNPSTrack,
                .Points = ConvertSRSPoints(pacotsSRS.SRSPoints)
            }
    End Function

    ''' <summary>
    ''' Points that do not convert are dropped, so a track whose points all fail ends up empty and
    ''' is then skipped by ConvertPacotsData.
    ''' </summary>
    Private Function ConvertSRSPoints(srsPoints As List(Of clsSRSData.clsSRSPoint)) As List(Of IAutoFastroutingWrapperSRSPoint)
        Dim srsPointList As New List(Of IAutoFastroutingWrapperSRSPoint)
        If srsPoints Is Nothing OrElse Not srsPoints.Any Then Return srsPointList
        For Each srsPoint In srsPoints
            Dim srsPointData As IAutoFastroutingWrapperSRSPoint = ConvertSRSPoint(srsPoint)
            If Not srsPointData Is Nothing Then srsPointList.Add(srsPointData)
        Next
        Return srsPointList
    End Function

    ''' <summary>
    ''' A track point needs an underlying navigation point for its id; without one it returns
    ''' Nothing.
    ''' </summary>
    Private Function ConvertSRSPoint(srsPoint As clsSRSData.clsSRSPoint) As IAutoFastroutingWrapperSRSPoint
        If srsPoint Is Nothing OrElse srsPoint.Point Is Nothing Then Return Nothing
        Return New AutoFastroutingSRSPoint With {
                .PointId = srsPoint.Point.PointId,
                .Position = New SelnoTix.Geography.Calculations.Position() With {.Latitude = srsPoint.Position.Latitude, .Longitude = srsPoint.Position.Longitude},
                .Identifier = srsPoint.ID,
                .FIR = srsPoint.FIR
            }
    End Function

    ''' <summary>
    ''' Copies each non-null identifier field by field into the wrapper type, keeping order and
    ''' duplicates.
    ''' </summary>
    Private Function GetProcedureIdentifiers(procedureIdentifierList As List(Of AutorouteProcedureIdentifier)) As List(Of IAutoFastroutingWrapperProcedureIdentifier)
        Dim procedureIdentifierListForAutoFastroutingWrapper As New List(Of IAutoFastroutingWrapperProcedureIdentifier)
        If procedureIdentifierList Is Nothing OrElse Not procedureIdentifierList.Any() Then Return procedureIdentifierListForAutoFastroutingWrapper
        For Each procedureIdentifier In procedureIdentifierList.Where(Function(i) Not i Is Nothing)
            Dim procedureIdentifierForAutoFastroutingWrapper = New AutoFastroutingProcedureIdentifier() With {
                .AirportIdentifier = procedureIdentifier.AirportIdentifier,
                .ProcedureIdentifier = procedureIdentifier.ProcedureIdentifier,
                .EnroutePointIdentifier = procedureIdentifier.EnroutePointIdentifier}
            procedureIdentifierListForAutoFastroutingWrapper.Add(procedureIdentifierForAutoFastroutingWrapper)
        Next
        Return procedureIdentifierListForAutoFastroutingWrapper
    End Function

    Private Function GetUserWaypoints(udwpList As List(Of clsUDWP)) As List(Of IAutoFastroutingWrapperUserWaypoint)
        Dim userWaypointList As New List(Of IAutoFastroutingWrapperUserWaypoint)
        If udwpList Is Nothing OrElse Not udwpList.Any() Then Return userWaypointList
        For Each udwp In udwpList.Where(Function(u) Not u Is Nothing)
            Dim userWaypoint = New AutoFastroutingPoint()
        Next
        Return userWaypointList
    End Function

    ''' <summary>
    ''' Only the point id is carried over; the wrapper point gets no position or name here.
    ''' </summary>
    Private Function GetPointList(pointList As List(Of IPoint)) As List(Of IAutoFastroutingWrapperPoint)
        Dim pointListOfWrapper As New List(Of IAutoFastroutingWrapperPoint)()
        If pointList Is Nothing OrElse Not pointList.Any() Then Return pointListOfWrapper
        For Each point In pointList
            Dim pointOfWrapper As IAutoFastroutingWrapperPoint = New AutoFastroutingPoint()
            pointOfWrapper.PointId = point.PointId
            pointListOfWrapper.Add(pointOfWrapper)
        Next
        Return pointListOfWrapper
    End Function

    Private Function ConvertUser(user As IUser) As IAutoFastroutingWrapperUser
        Return AutoFastroutingConverter.ConvertUser(user)
    End Function

    ''' <summary>
    ''' A user-defined waypoint becomes a typed user waypoint; a NAV item is looked up by its
    ''' Number. Any other item, or a NAV number without a waypoint, throws. Nothing in, or an item
    ''' without content, returns Nothing.
    ''' </summary>
    Private Function ConvertToAutorouteStartItem(autorouteStartData As clsAutorouteStartData, mapItem As clsMapItem) As AutorouteStartItem
        Dim navRepository As NavigationRepository = GetNAVRepository(autorouteStartData)
        If mapItem Is Nothing OrElse mapItem.Item Is Nothing Then Return Nothing
        Dim point As IPoint = Nothing
        If TypeOf (mapItem.Item) Is clsUDWP Then
            point = ConvertToUserDefinedWaypoint(mapItem)
            Return New AutorouteStartItem(point) With {.Type = AutorouteItemType.UserDefinedWaypoint}
        Else
            If TypeOf (mapItem.Item) Is clsNAVItem Then
                Dim navItem As clsNAVItem = DirectCast(mapItem.Item, clsNAVItem)
                point = navRepository.GetAllWaypoints(True).FirstOrDefault(Function(w) w.PointId = navItem.Number)
            End If
        End If
        If point Is Nothing Then Throw New NotImplementedException("Item could not be converted to navPoint")
        Return New AutorouteStartItem(point)
    End Function

    ''' <summary>
    ''' Builds a point from the item's NAV fields, with the FIR passed for both FIR arguments, and
    ''' wraps it as a user waypoint.
    ''' </summary>
    Private Function ConvertToUserDefinedWaypoint(mapItem As clsMapItem) As IPoint
        If mapItem Is Nothing OrElse mapItem.Item Is Nothing Then Return Nothing
        Dim navItem As clsNAVItem = DirectCast(mapItem.Item, clsNAVItem)
        Dim point As IPoint = New EPoint(navItem.Number, navItem.Position.Latitude, navItem.Position.Longitude, navItem.FIR, navItem.FIR, navItem.ID, navItem.Icao, navItem.Var.ToString(), String.Empty, navItem.Name)
        Return New EUserWaypoint(point, "U", 6)
    End Function

    ''' <summary>
    ''' Resolves the end point by item kind: user waypoints directly, NAV items by Number, a STAR by
    ''' its first point and a SID by its last point, each looked up by NAV number. No match throws.
    ''' </summary>
    Private Function ConvertToAutorouteEndItem(autorouteStartData As clsAutorouteStartData, mapItem As clsMapItem) As AutorouteEndItem
        Dim navRepository As NavigationRepository = GetNAVRepository(autorouteStartData)
        If mapItem Is Nothing OrElse mapItem.Item Is Nothing Then Return Nothing
        Dim point As IPoint = Nothing

        If TypeOf (mapItem.Item) Is clsUDWP Then
            point = ConvertToUserDefinedWaypoint(mapItem)
            Return New AutorouteEndItem(point)
        Else

            If TypeOf (mapItem.Item) Is clsNAVItem Then
                Dim navItem As clsNAVItem = DirectCast(mapItem.Item, clsNAVItem)
                point = navRepository.GetAllWaypoints(False).FirstOrDefault(Function(w) w.PointId = navItem.Number)
            End If
            If TypeOf (mapItem.Item) Is clsStarData Then
                Dim starStartPoint As clsStarData = DirectCast(mapItem.Item, clsStarData)
                point = navRepository.GetAllWaypoints(False).FirstOrDefault(Function(w) w.PointId = starStartPoint.FirstPoint().NAVNumber)
            End If
            If TypeOf (mapItem.Item) Is clsSidData Then
                Dim sidEndPoint As clsSidData = DirectCast(mapItem.Item, clsSidData)
                point = navRepository.GetAllWaypoints(False).FirstOrDefault(Function(w) w.PointId = sidEndPoint.LastPoint().NAVNumber)
            End If
        End If

        If point Is Nothing Then Throw New NotImplementedException("Item could not be converted to navPoint")
        Return New AutorouteEndItem(point)
    End Function

    ''' <summary>
    ''' The repository is taken from the accessor keyed by the start data's connection string, so
    ''' every lookup in this form uses the same database the start data names.
    ''' </summary>
    Private Function GetNAVRepository(autorouteStartData As clsAutorouteStartData) As NavigationRepository
        Return NavigationDataManagerAccessor.Instance(autorouteStartData.NavDatabaseConnectionString).Repository
    End Function

    ''' <summary>
    ''' Shows the selected status line in a text dialog; with nothing selected the ToString call
    ''' throws and the error is reported. The dialog is disposed in every case.
    ''' </summary>
    Private Sub lstStatus_DoubleClick(sender As Object, e As EventArgs) Handles lstStatus.DoubleClick
        Dim testform As New frmShowText
        Try
            testform.TextBox1.Text = lstStatus.SelectedItem.ToString
            testform.ShowDialog(Me)
        Catch ex As Exception
            Call ErrorHandler.ErrorHandler.CatchError(ex)
        Finally
            testform.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Advances the bar while it is visible, so progress keeps moving through the timer ticks for
    ''' as long as the search runs.
    ''' </summary>
    Private Sub ProgressTimer_Tick(sender As Object, e As EventArgs) Handles ProgressTimer.Tick
        Try
            If ProgressBar1.Visible Then IncreaseProgress()
            If AutorouteBackgroundWorker.CancellationPending AndAlso Me.InvokeRequired Then Thread.CurrentThread.Abort()
        Catch ex As Exception
            Call ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

End Class
