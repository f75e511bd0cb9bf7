Imports System.IO
Imports SelnoTix.Legacy.AutorouteClasses
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.NavigationDatabase.Entity
Imports SelnoTix.NavigationDatabase.Interfaces
Imports SelnoTix.NavigationDataManager
Imports SelnoTix.NavigationDatabase.Route
Imports SelnoTix.Utility.ASGeometry.Coordinates
Imports log4net
''' <summary>
''' Loads route data into a clsAutorouteStartData, filters segments by avoided airspaces and
''' distance limits, and ranks departure points. Most state is written straight into the start data,
''' so the load methods skip work that an earlier call already did.
''' </summary>
Public Class AutorouteNAVDataHelper

    ''' <summary>
    '''     Backing field for <seealso cref="AvoidFirList" />
    ''' </summary>
    Private _AvoidFirList As New Dictionary(Of String, IEnumerable(Of EAirspace))

    ''' <summary>
    '''     This list contains All the Airspaces that we need to avoid - eventually
    '''     This contains <seealso cref="EAirspace" /> added from the <seealso cref="GetFIRList(String)" /> method during
    '''     Pathcalculation
    ''' </summary>
    Public ReadOnly Property AvoidFirList() As Dictionary(Of String, IEnumerable(Of EAirspace))
        Get
            Return _AvoidFirList
        End Get
    End Property

    ''' <summary>
    ''' Guards every read and write of AvoidFirList in GetFIRList.
    ''' </summary>
    Private ReadOnly avoidFirListLockObject As New Object

    ''' <summary>
    '''     Raise action events or not (disable when serving as web/service component)
    ''' </summary>
    Public Shared RaiseActionEvents As Boolean = True

    Public Event Autoroute_Action(ByVal strAction As String)

    Private Sub AutorouteSegmentFactory_Autoroute_Action(strAction As String)
        RaiseEvent Autoroute_Action(strAction)
    End Sub

#Region "CLASSVARIABLES"
    ''' <summary>
    '''     Properties - User input from PreProcessor / Autorouteform, Assigned by <seealso cref="Autoroute" />
    ''' </summary>
    Private _AutorouteStartData As clsAutorouteStartData

    ''' <summary>
    '''     EF intance for NAV-data
    ''' </summary>
    Private _NAVRepo As NavigationRepository

    Private _NAVDataHelperInstance As NavigationDataHelper
#End Region

#Region "CLASSPROPERTIES"
    ''' <summary>
    '''     Properties - User input from PreProcessor / Autorouteform, Assigned by <seealso cref="Autoroute" />
    ''' </summary>
    Public Property AutorouteStartData() As clsAutorouteStartData
        Get
            Return _AutorouteStartData
        End Get
        Set
            _AutorouteStartData = Value
        End Set
    End Property

    ''' <summary>
    '''     Entity framework-instance
    ''' </summary>
    Public Property NAVRepo() As NavigationRepository
        Get
            Return _NAVRepo
        End Get
        Set
            _NAVRepo = Value
        End Set
    End Property

    Public Property NAVDataHelperInstance() As NavigationDataHelper
        Get
            Return _NAVDataHelperInstance
        End Get
        Set
            _NAVDataHelperInstance = Value
        End Set
    End Property
#End Region

#Region "CLASSMETHODS"

    ''' <summary>
    ''' NAVRepo is taken from the same NavigationDataHelper, so queries made here and through the
    ''' helper use one repository.
    ''' </summary>
    Public Sub New(navDatabaseConnectionString As String)
        'Create EF-instance for NAV-data
        NAVDataHelperInstance = NavigationDataHelper.Instance(navDatabaseConnectionString)
        NAVRepo = NAVDataHelperInstance.NavRepo
    End Sub

    ''' <summary>
    ''' Scans every waypoint on each call. Returns Nothing when no waypoint has this PointId; more
    ''' than one match throws.
    ''' </summary>
    Public Function GetPointFromId(PointId As Integer) As IPoint
        'Here is an assumption that there can be only one point in the nav db with a specific pointid. If that is not the case, an exception is thrown
        Dim allPoints As List(Of IPoint) = NAVDataHelperInstance.GetAllWaypoints(True).Where(Function(p) p.PointId = PointId).ToList()
        If allPoints.Count > 1 Then
            Throw New Exception("More than one waypoint in the NAV database matches the PointId: " & PointId)
        End If
        Return allPoints.FirstOrDefault()
    End Function

    ''' <summary>
    '''     This Function will Call Load all RAD-segments and STARS then create all segments and return them as an AutoRoute
    ''' </summary>
    Public Sub CreateAutoRouteSegments(ByVal AutorouteStartData As clsAutorouteStartData)
        ' Stored before the factory runs, because the departure-point helpers read this property
        ' rather than a parameter.
        Me.AutorouteStartData = AutorouteStartData
        'Do the whole process of creating all the different segments and combining them
        Dim factory As AutorouteSegmentsFactory = New AutorouteSegmentsFactory(AutorouteStartData, Me)
        AddHandler factory.Autoroute_Action, AddressOf AutorouteSegmentFactory_Autoroute_Action
        factory.CreateAutoRouteSegments()
    End Sub

    Public Function CheckAvoidFIR(ByVal segment As clsAutoRouteSegment, ByVal avoidFir As String) As Boolean
        Dim CheckFIR As Boolean = True
        Try
            ' True means the segment may be used; it is also the answer when there is nothing to
            ' check. STIntersects counts any overlap, even one shared point, as a hit.
            If segment Is Nothing OrElse String.IsNullOrEmpty(avoidFir) Then Return CheckFIR
            'This is temporarily done to ensure that we do run all the route in the internal database during the same thread
            'that way we can share the same dbcontext for all pathcalculations runned on this class 
            'Please don't use Async here as that will result in calls on multiple dbcontext threads from EntityFramework
            'This will result in timeouts in larger routes as EF seems to exclusively lock the DBContext during calls making
            'concurrent access very slow
            'Inside the reason was mixed inhomogen data ,which is not even there now for the new format, we now take it simply,
            'if a single point interesects an avoidfir
            Dim intersectingAirspaces = GetFIRList(avoidFir).Any(Function(airspace) airspace.Shape.STIntersects(segment.Shape))
            If intersectingAirspaces Then Return False
            Return CheckFIR
        Catch ex As Exception
            ' Rewrapping as New Exception(ex.ToString) leaves callers with only System.Exception.
            ' The original type and stack trace survive only as message text; most handlers in
            ' this class do the same.
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Private Function GetFIRList(firList As String) As IEnumerable(Of EAirspace)
        Dim firAirspaces As New List(Of EAirspace)
        If String.IsNullOrEmpty(firList) Then
            Return firAirspaces
        Else
            SyncLock avoidFirListLockObject
                ' The cache key is the raw avoid string, so "EG/LF" and "LF/EG" are cached
                ' separately. The database query runs inside the lock, so a second caller with the
                ' same string waits and then reads the cached list. All callers share the cached
                ' list object.
                If AvoidFirList.ContainsKey(firList) Then Return AvoidFirList(firList)
                ' This keeps airspaces for which the string check returns False, that is, those
                ' whose identifier starts with one of the codes.
                firAirspaces.AddRange(NAVRepo.Airspaces.Where(Function(a) Not CheckAvoidFIR(a.AirspaceIdentifier, firList)))
                'Add this firlist result to the dictionary for lookup if this method is called again
                AvoidFirList.Add(firList, firAirspaces)
            End SyncLock
        End If
        Return firAirspaces
    End Function

    Friend Shared Function CheckAvoidFIR(ByVal firIdentifier As String, ByVal avoidFIR As String) As Boolean
        Dim result As Boolean
        Try
            ' In VB a Nothing string equals "", so Nothing on either side also returns True,
            ' meaning not avoided.
            If avoidFIR = "" OrElse firIdentifier = "" Then Return True

            Dim firList() As String
            ' Codes are upper-cased but firIdentifier is not, so matching is case-sensitive
            ' against the identifier as stored. A code matches when the identifier starts with it:
            ' "eg/lf" gives EG and LF, and an identifier starting with EG yields False.
            firList = avoidFIR.ToUpper().Split("/".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
            For Each FirCode As String In firList
                If FirCode.Trim <> "" Then
                    If firIdentifier.IndexOf(FirCode.Trim) = 0 Then
                        'Found this FirCode at the START of the Firname, return false
                        result = False
                        Exit For
                    Else
                        result = True 'This FirCode does not match, continue with the next code
                    End If
                End If
            Next
            ' True only when at least one non-blank code was tested and none matched; the first
            ' match ends the loop.
            Return result

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <returns>True = segment OK, NoCheck = true - false = segment either too short or too long, should not be used</returns>
    Public Shared Function IsSegmentWithinLimits(autorouteStartData As clsAutorouteStartData, ByVal fromPos As clsPosition, ByVal toPos As clsPosition)
        Dim SegDistance As Double

        Dim RoutePosition As clsPosition = autorouteStartData.ADEP.Position
        If autorouteStartData.FromItem IsNot Nothing AndAlso autorouteStartData.FromItem.Position IsNot Nothing Then
            RoutePosition = autorouteStartData.FromItem.Position
        End If


        ' The total always starts from ADEP, while the corridor test below uses FromItem when it
        ' has a position. Only fromPos is tested against the corridor; toPos counts only in this
        ' total.
        SegDistance = autorouteStartData.ADEP.Position.GCDistanceTo(fromPos) + fromPos.GCDistanceTo(toPos) +
                      toPos.GCDistanceTo(
                          autorouteStartData.EndPosition)
        If SegDistance > autorouteStartData.MaxDistance Then Return False

        ' MaxRouteDistFactor is a percentage. A value of 20 lets start-fromPos-DEST be up to 120%
        ' of start-DEST.
        If GCDistFromGCTrackLessThanBuffer(fromPos, RoutePosition, autorouteStartData.DEST.Position,
                                           autorouteStartData.MaxRouteDistFactor) = False Then Return False

        Return True
    End Function

    ''' <summary>
    '''     This checks if the distance from the Position to the GCTrack between GCStartPos and GCEndPos is less than a
    '''     buffer-distance (GCRouteDistanceBuffer) away from the GC-track between GCStartPos and GCEndPos.
    '''     If the distance from Position to the GCTrack between GCStartPos and GCEndPos is greater than
    '''     GCRouteDistanceBuffer, False is returned.
    ''' </summary>
    ''' <param name="GCRouteDistanceBuffer">
    '''     The buffer around the GC Track between GCStartPos and GCEndPos (in % of total distance between
    '''     GCStartPos and GCEndPos)
    ''' </param>
    ''' <returns>
    '''     True if the distance from the Position to the GCTrack between GCStartPos and GCEndPos is NOT greater than
    '''     GCRouteDistanceBuffer. False otherwise.
    ''' </returns>
    Private Shared Function GCDistFromGCTrackLessThanBuffer(ByVal Position As clsPosition,
                                                            ByVal GCStartPos As clsPosition, ByVal GCEndPos As clsPosition,
                                                            ByVal GCRouteDistanceBuffer As Double) As Boolean
        ' The points that pass form an ellipse with the two ends as foci. For a route of 1000 with
        ' buffer 10, a point 600 from the start and 550 from the end (1150) fails, while 500 and
        ' 580 (1080) passes. A buffer of 0 admits only points on the track.
        Try
            'Calculate the distance between the two supplied GC positions
            Dim RouteDistance As Double = CalculateDistance(GCStartPos, GCEndPos)
            'Calculate the distance of the current position the first GC position
            Dim PositionDistance As Double = CalculateDistance(GCStartPos, Position)
            'Calculate the distance of the current position from the second GC position
            Dim PositionToEndDistance As Double = CalculateDistance(GCEndPos, Position)

            'If the total of the two position distances is greater than the calculated direct distance plus the route-factor, return false.
            If PositionDistance + PositionToEndDistance > (1 + GCRouteDistanceBuffer/100)*RouteDistance Then Return _
                False

            'Return true - the distance to both positions combined is less than the GC distance between the positions plus the specified %-buffer
            Return True
        Catch ex As Exception
            Throw New Exception("AutorouteClasses - AutorouteShared", ex)
        End Try
    End Function

    ''' <summary>
    '''     Call the needed methods to create an initial departure point list of NAVAIDs.
    ''' </summary>
    ''' <returns>A list of NavAids.</returns>
    Public Function GetInitialDepPointList(ByVal autorouteStartData As clsAutorouteStartData) _
    As List(Of AutorouteDeparturePoint)
        ' Only the first call uses the parameter. GetSIDPointsList gets it, but the distance
        ' checks, NotViaList and ViaList rules, the search without SIDs and SortDepPointsByDist
        ' all read the AutorouteStartData property. That property must hold the same object before
        ' this runs, as CreateAutoRouteSegments arranges.
        Try
            'Get all the SID points for the airport
            If AutorouteShared.RaiseActionEvents Then RaiseEvent Autoroute_Action("GetInitialDepPointList - Getting SIDPoints")
            Dim sidPointList As List(Of AutorouteDeparturePoint) = GetSIDPointsList(autorouteStartData)
            'If sid points are missing, get departure points without sid points
            Dim depPointList As List(Of AutorouteDeparturePoint)
            If sidPointList.Count = 0 Then
                depPointList = GetDepPointListWithNoSidPoints()
            Else
                depPointList = GetDepPointListFromSidPoints(sidPointList)
            End If
            Return SortDepPointsByDist(depPointList)
        Catch ex As Exception
            Throw New Exception("clsMap - GetInitialDepPoint", ex)
        End Try
    End Function


    ''' <summary>
    ''' Returns False when both ids are empty. Returns True when no exclusion entry names ADEP.
    ''' Otherwise returns False if any ADEP entry matches either the procedure or the enroute point.
    ''' Entries with both fields empty are ignored.
    ''' </summary>
    Public Shared Function IsSIDAvailable(autorouteStartData As clsAutorouteStartData, sidId As String, pointId As String
        ) As Boolean
        Try
            If String.IsNullOrEmpty(sidId) AndAlso String.IsNullOrEmpty(pointId) Then Return False
            If autorouteStartData.NoUseSidList Is Nothing OrElse
               Not autorouteStartData.NoUseSidList.Any(
                   Function(n) n.AirportIdentifier = autorouteStartData.ADEP.Id) Then Return True
            Return _
                Not autorouteStartData.NoUseSidList.Where(
                    Function(n) n.AirportIdentifier = autorouteStartData.ADEP.Id AndAlso
                                (Not String.IsNullOrEmpty(n.ProcedureIdentifier) OrElse
                                 Not String.IsNullOrEmpty(n.EnroutePointIdentifier))).Any(
                        Function(n) _
                            ((Not String.IsNullOrEmpty(n.ProcedureIdentifier)) AndAlso n.ProcedureIdentifier = sidId) OrElse
                            ((Not String.IsNullOrEmpty(n.EnroutePointIdentifier)) AndAlso n.EnroutePointIdentifier = pointId))
        Catch ex As Exception
            Throw New Exception("SIDData - IsSIDAvailable", ex)
        End Try
    End Function

    ''' <summary>
    '''     Load HIGH-AWY, STARS and NAT from SQL-Server. AIRAC
    '''     Control which data to load based on what AllowedRouteMode is selected (NAT,HIGH-AWY,RAD,AUSOTS etc)
    ''' </summary>
    Public Sub LoadData(autorouteStartData As clsAutorouteStartData)

        Try
            If autorouteStartData.Cancelled Then Exit Sub
            'Get RAD-SEGMENTS AND PACOTS-SEGMENTS
            If autorouteStartData.SRSList.Count = 0 Then
                ' The whole standard-route group loads only while SRSList is empty, so a second
                ' call keeps the first result. LoadSRS must run before LoadRADSRS. LoadSRS
                ' replaces SRSList and does nothing once it has items, while LoadRADSRS appends to
                ' it; reversed, the RAD items would make LoadSRS skip the standard routes.
                If RaiseActionEvents Then RaiseEvent Autoroute_Action("Start loading standardroutes")
                'Load RAD-data
                LoadSRS(autorouteStartData)

                'Load RAD-Specific data (common points included in Tactical part of routes)
                LoadRADSRS(autorouteStartData)
                LoadNAT(autorouteStartData, autorouteStartData.LoadAll)
                LoadAUSOTS(autorouteStartData)
                'Get the RAD-Segments that are missing or not correctly described
                'in StandardRoutesSQL and add them to SRSList
                'The PACOTS data didn't replace any route segments
                'Continue to load the other data  
                LoadPACOTS(autorouteStartData)
            End If
            ' STARs are loaded only while ArrPoints is empty, so arrival points from an earlier
            ' call are kept.
            If autorouteStartData.ArrPoints.Count = 0 Then
                If RaiseActionEvents Then RaiseEvent Autoroute_Action("Loading STARs")
                LoadSTAR(autorouteStartData)
            End If

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub


    Private Sub LoadSRS(ByVal AutorouteStartData As clsAutorouteStartData)
        'Load RAD standard routes for the given ADEP-ADES  
        Try

            If AutorouteStartData.SRSList.Count = 0 Then
                If RaiseActionEvents Then RaiseEvent Autoroute_Action("Loading RAD standardroutes")
                'Load RAD SRS Items
                AutorouteStartData.SRSList = NAVDataHelperInstance.GetSRSItems(AutorouteStartData.ADEP,
                                                                               AutorouteStartData.DEST,
                                                                               AutorouteStartData.Flightlevel,
                                                                               AutorouteStartData.ShouldLoadAllSRSDestRoutes)


                If RaiseActionEvents Then RaiseEvent Autoroute_Action("RAD Standard Routes Loaded")
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    Public Sub LoadRADSRS(ByVal AutorouteStartData As clsAutorouteStartData)
        Try

            If AutorouteStartData.RADSRSList.Count = 0 Then
                If RaiseActionEvents Then RaiseEvent Autoroute_Action("Loading RAD standardroutes")
                'Load RAD SRS Items
                AutorouteStartData.RADSRSList = NAVDataHelperInstance.GetRADSRSItems(AutorouteStartData.ADEP,
                                                                                 AutorouteStartData.DEST,
                                                                                 AutorouteStartData.Flightlevel)
                'Also add it to the SRSList
                For Each radsrsItem As clsSRSData In AutorouteStartData.RADSRSList
                    AutorouteStartData.SRSList.Add(radsrsItem)
                Next

                If RaiseActionEvents Then RaiseEvent Autoroute_Action("RAD Standard Routes Loaded")
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    '''     This Method load any needed NAT-Tracks
    '''     It will check if WestBound NAT-Tracks should be used
    '''     and/or
    '''     if EastBound NAT-tracks should be used
    ''' </summary>
    ''' <param name="autorouteStartData"></param>
    ''' <param name="LoadAll">
    '''     If LoadAll is false, only add those processed NAT tracsk that are relevant for the avoid
    '''     FIR condition.
    '''     If LoadAll is true, add all processed NAT routes.
    ''' </param>
    Private Sub LoadNAT(autorouteStartData As clsAutorouteStartData, ByVal LoadAll As Boolean)
        Dim NatFileName As String

        'Save current format for later - NATWest, NATEast
        Dim NATFile As clsNATFile
        Try
            If RaiseActionEvents Then RaiseEvent Autoroute_Action("Loading NAT Tracks")

            If autorouteStartData.Cancelled Then Exit Sub

            'UseNATTracks and/or UseOppositeNATTracks is automatically set based on time for GC-TRACK westside-eastside crossing

            If RaiseActionEvents Then RaiseEvent Autoroute_Action("Checking if Westbound NAT Tracks should be used")

            ' CheckNATWestbound and CheckNATEastbound require ADEP and DEST on opposite sides of
            ' 30W in opposite directions, so at most one of the two branches runs. Westbound reads
            ' TRACKE.PPS as the main file and TRACKC.PPS as the opposite file; the eastbound
            ' branch swaps them. Both validity windows are set in either case.
            If CheckNATWestbound(autorouteStartData) Then
                'NATWest is used
                If RaiseActionEvents Then RaiseEvent Autoroute_Action("Loading Westbound NAT Tracks")
                NatFileName = Path.Combine(GetWXDir(autorouteStartData).FullName, "TRACKE.PPS")
                NATFile = New clsNATFile()
                autorouteStartData.NATList = NATFile.Load(NatFileName)

                If RaiseActionEvents Then RaiseEvent Autoroute_Action("Setting WestboundNATTracks Validity (From/To)")

                autorouteStartData.NATStartTimeWestBound = NATFile.ValidFrom
                autorouteStartData.NATEndTimeWestBound = NATFile.ValidTo

                If RaiseActionEvents Then RaiseEvent Autoroute_Action("Loading EastboundNATTracks (Opposite)")
                NatFileName = Path.Combine(GetWXDir(autorouteStartData).FullName, "TRACKC.PPS")
                Dim natFile2 As New clsNATFile()
                autorouteStartData.NATOppositeList = natFile2.Load(NatFileName)

                If RaiseActionEvents Then RaiseEvent Autoroute_Action("Setting EastboundNATTracks Validity (From/To) (Opposite)")

                autorouteStartData.NATStartTimeEastBound = natFile2.ValidFrom
                autorouteStartData.NATEndTimeEastBound = natFile2.ValidTo

                If RaiseActionEvents Then RaiseEvent Autoroute_Action("Checking if NAT Tracks and Opposite NAT Tracks are active")

                ' This must run after both validity windows are stored above, because it compares
                ' the 30W crossing time with them. Apart from ForceUsingOTS it can only turn
                ' UseNATTracks off. The main tracks are therefore processed only if that flag was
                ' already set, for example by SetUseNatTracks.
                CheckNATTrackActive(autorouteStartData)

                If autorouteStartData.UseNATTracks Then
                    If RaiseActionEvents Then RaiseEvent Autoroute_Action("Processing Westbound NAT Tracks")

                    'Process current format and convert it to SRS-format ready to add to the standard SRS-list
                    autorouteStartData.NATSRSList = ProcessNAT(autorouteStartData)
                End If

                If autorouteStartData.UseOppositeNATTracks Then
                    If RaiseActionEvents Then RaiseEvent Autoroute_Action("Processing Eastbound NAT Tracks (Opposite)")

                    'Process opposite format and convert it to SRS-format ready to add to the standard SRS-list
                    autorouteStartData.NATOppositeSRSList = ProcessOppositeNAT(autorouteStartData)
                End If
            End If

            If RaiseActionEvents Then RaiseEvent Autoroute_Action("Checking if Eastbound NAT Tracks should be used")

            If CheckNATEastbound(autorouteStartData) Then
                'NATEast is used

                If RaiseActionEvents Then RaiseEvent Autoroute_Action("Loading Eastbound NAT Tracks")

                NatFileName = Path.Combine(GetWXDir(autorouteStartData).FullName, "TRACKC.PPS")
                NATFile = New clsNATFile()
                autorouteStartData.NATList = NATFile.Load(NatFileName)

                If RaiseActionEvents Then RaiseEvent Autoroute_Action("Setting EastboundNATTracks Validity (From/To)")

                autorouteStartData.NATStartTimeEastBound = NATFile.ValidFrom
                autorouteStartData.NATEndTimeEastBound = NATFile.ValidTo

                If RaiseActionEvents Then RaiseEvent Autoroute_Action("Loading WestboundNATTracks (Opposite)")

                NatFileName = Path.Combine(GetWXDir(autorouteStartData).FullName, "TRACKE.PPS")
                Dim natFile2 As New clsNATFile()
                autorouteStartData.NATOppositeList = natFile2.Load(NatFileName)

                If RaiseActionEvents Then RaiseEvent Autoroute_Action("Setting WestboundNATTracks Validity (From/To) (Opposite)")

                autorouteStartData.NATStartTimeWestBound = natFile2.ValidFrom
                autorouteStartData.NATEndTimeWestBound = natFile2.ValidTo

                If RaiseActionEvents Then RaiseEvent Autoroute_Action("Checking if NAT Tracks and Opposite NAT Tracks are active")

                CheckNATTrackActive(autorouteStartData)

                If autorouteStartData.UseNATTracks Then
                    If RaiseActionEvents Then RaiseEvent Autoroute_Action("Processing Eastbound NAT Tracks")
                    'This function converts the NAT data to a SRS format an returns it as a SRS list to be added to the regular SRS list.
                    autorouteStartData.NATSRSList = ProcessNAT(autorouteStartData)
                End If

                If autorouteStartData.UseOppositeNATTracks Then
                    If RaiseActionEvents Then RaiseEvent Autoroute_Action("Processing Westbound NAT Tracks (Opposite)")
                    'This function converts the NAT data to a SRS format an returns it as a SRS list to be added to the regular SRS list.
                    autorouteStartData.NATOppositeSRSList = ProcessOppositeNAT(autorouteStartData)
                End If
            End If
            ' This runs whether or not either NAT branch above ran. It merges only NATSRSList;
            ' NATOppositeSRSList stays in its own list and is not added to SRSList here.
            autorouteStartData.SRSList.AddRange(autorouteStartData.NATSRSList)
        Catch ex As Exception
            Throw New Exception("clsAutoRoute - LoadNAT", ex)
        End Try
    End Sub

    ''' <summary>
    '''     Process the current data to SRS-format.
    ''' </summary>
    ''' <param name="autorouteStartData"></param>
    ''' <returns>A list of SRS-items that have been modified to fit the requirements for the autoroute query.</returns>
    Private Function ProcessNAT(autorouteStartData As clsAutorouteStartData) As List(Of clsSRSData)
        ' The helper's ProcessNAT runs before the per-track conversion, and GetSRSFromNAT
        ' returning Nothing skips that track. Items are appended to NATSRSList without clearing
        ' it, and that same list object is returned, so a repeated call adds the tracks again.
        NAVDataHelperInstance.ProcessNAT(autorouteStartData.ADEP, autorouteStartData.DEST,
                                         autorouteStartData.NATList, autorouteStartData.Flightlevel,
                                         autorouteStartData.UseTacanRoutes, autorouteStartData.OrigBLPos,
                                         autorouteStartData.OrigTRPos)

        For Each natData As clsNATData In autorouteStartData.NATList

            Dim SRSData As clsSRSData = NAVDataHelperInstance.GetSRSFromNAT(natData, autorouteStartData.Flightlevel,
                                                                            autorouteStartData.UseTacanRoutes)
            If SRSData IsNot Nothing Then autorouteStartData.NATSRSList.Add(SRSData)
        Next
        Return autorouteStartData.NATSRSList
    End Function

    ''' <summary>
    '''     Process the opposite data to SRS-format.
    ''' </summary>
    ''' <param name="autorouteStartData"></param>
    ''' <returns>A list of SRS-items that have been modified to fit the requirements for the autoroute query.</returns>
    Private Function ProcessOppositeNAT(autorouteStartData As clsAutorouteStartData) As List(Of clsSRSData)
        ' Same as ProcessNAT, but for NATOppositeList, appending to NATOppositeSRSList.
        NAVDataHelperInstance.ProcessNAT(autorouteStartData.ADEP, autorouteStartData.DEST,
                                         autorouteStartData.NATOppositeList, autorouteStartData.Flightlevel,
                                         autorouteStartData.UseTacanRoutes, autorouteStartData.OrigBLPos,
                                         autorouteStartData.OrigTRPos)
        For Each natData As clsNATData In autorouteStartData.NATOppositeList

            Dim SRSData As clsSRSData = NAVDataHelperInstance.GetSRSFromNAT(natData, autorouteStartData.Flightlevel,
                                                                            autorouteStartData.UseTacanRoutes)
            If SRSData IsNot Nothing Then autorouteStartData.NATOppositeSRSList.Add(SRSData)
        Next

        Return autorouteStartData.NATOppositeSRSList
    End Function

    Private Sub CheckNATTrackActive(ByVal AutorouteStartData As clsAutorouteStartData)
        Try
            Dim UTCETO As DateTime

            If RaiseActionEvents Then RaiseEvent Autoroute_Action("Checking if NAT Tracks are active - Calling GetTimeGCCrossing30West")
            ' ForceUsingOTS skips every time check and leaves UseOppositeNATTracks as it was.
            If AutorouteStartData.ForceUsingOTS Then
                AutorouteStartData.UseNATTracks = True
                Exit Sub
            End If

            ' The If below compares with Nothing, which for DateTime is DateTime.MinValue, so the
            ' window checks run only when a real time came back. In the westbound case the main
            ' tracks use the westbound window and the opposite tracks use the eastbound window.
            ' The eastbound case mirrors this. Only the opposite flag can be switched back on.
            UTCETO = GetTimeGCCrossing30West(AutorouteStartData)
            If RaiseActionEvents Then RaiseEvent Autoroute_Action("UTCETO Crossing 30W: " & UTCETO.ToString)

            'If NAT Time is set, then there is a GC-crossing
            If UTCETO > Nothing Then
                'Check that current time is within NAT Tracks valid time
                If CheckNATWestbound(AutorouteStartData) Then
                    'WestBound NAT used
                    If RaiseActionEvents Then RaiseEvent Autoroute_Action("Westbound NAT Tracks used - Checking Validity Time")

                    'Check that time is within Westbound NAT Tracks Time-of-Validity
                    If UTCETO < AutorouteStartData.NATStartTimeWestBound OrElse _
                       UTCETO > AutorouteStartData.NATEndTimeWestBound Then
                        If RaiseActionEvents Then RaiseEvent Autoroute_Action("UTCETO < AutorouteStartData.NATStartTimeWestBound Or UTCETO > AutorouteStartData.NATEndTimeWestBound - UseNATTracks = False")
                        AutorouteStartData.UseNATTracks = False
                    End If

                    'Check that time is within Eastbound NAT Tracks Time-of-Validity
                    If UTCETO < AutorouteStartData.NATStartTimeEastBound OrElse _
                       UTCETO > AutorouteStartData.NATEndTimeEastBound Then
                        If RaiseActionEvents Then RaiseEvent Autoroute_Action("UTCETO < AutorouteStartData.NATStartTimeEastBound Or UTCETO > AutorouteStartData.NATEndTimeEastBound - UseOppositeNATTracks = False")
                        AutorouteStartData.UseOppositeNATTracks = False
                    Else
                        If RaiseActionEvents Then RaiseEvent Autoroute_Action("NOT UTCETO < AutorouteStartData.NATStartTimeEastBound Or UTCETO > AutorouteStartData.NATEndTimeEastBound - UseOppositeNATTracks = True")
                        AutorouteStartData.UseOppositeNATTracks = True
                    End If
                Else
                    'EastBound NAT used
                    If RaiseActionEvents Then RaiseEvent Autoroute_Action("Eastbound NAT Tracks used - Checking Validity Time")
                    'Check that time is within NAT Tracks Time-of-Validity
                    If UTCETO < AutorouteStartData.NATStartTimeEastBound OrElse UTCETO > _
                       AutorouteStartData.NATEndTimeEastBound Then
                        If RaiseActionEvents Then RaiseEvent Autoroute_Action("UTCETO < AutorouteStartData.NATStartTimeEastBound Or UTCETO > AutorouteStartData.NATEndTimeEastBound - UseNATTracks = False")
                        AutorouteStartData.UseNATTracks = False
                    End If

                    'Check that time is within NAT Tracks Time-of-Validity
                    If UTCETO < AutorouteStartData.NATStartTimeWestBound OrElse UTCETO > _
                       AutorouteStartData.NATEndTimeWestBound Then
                        If RaiseActionEvents Then RaiseEvent Autoroute_Action("UTCETO < AutorouteStartData.NATStartTimeWestBound Or UTCETO > AutorouteStartData.NATEndTimeWestBound - UseOppositeNATTracks = False")
                        AutorouteStartData.UseOppositeNATTracks = False
                    Else
                        If RaiseActionEvents Then RaiseEvent Autoroute_Action("NOT UTCETO < AutorouteStartData.NATStartTimeWestBound Or UTCETO > AutorouteStartData.NATEndTimeWestBound - UseOppositeNATTracks = True")
                        AutorouteStartData.UseOppositeNATTracks = True
                    End If
                End If

            End If

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Both latitudes must be above 0 and at least one at or above 30, with ADEP east of 30W and
    ''' DEST west of it. ADEP at 51N 0.5W with DEST at 40N 74W qualifies. A longitude of exactly -30
    ''' fails both this test and the eastbound one.
    ''' </summary>
    Public Function CheckNATWestbound(ByVal AutorouteStartData As clsAutorouteStartData) As Boolean
        Dim CheckIfNotAboveNorth As Boolean = False
        Dim CheckedOK As Boolean = False
        Try
            If AutorouteStartData.ADEP IsNot Nothing AndAlso AutorouteStartData.ADEP.Position IsNot Nothing AndAlso _
               AutorouteStartData.DEST IsNot Nothing AndAlso AutorouteStartData.DEST.Position IsNot Nothing Then
                'Check if the current point whae are checking is north of 30N
                If AutorouteStartData.ADEP.Position.Latitude > 0 AndAlso AutorouteStartData.DEST.Position.Latitude > 0 Then
                    If AutorouteStartData.ADEP.Position.Latitude >= 30 OrElse
                       AutorouteStartData.DEST.Position.Latitude >= 30 Then
                        CheckIfNotAboveNorth = True
                    End If
                End If

                If CheckIfNotAboveNorth Then
                    'Check if the current point is crossing GC westside-eastside
                    'point has to be east of -30W to be within WestBound NAT Tracks
                    If AutorouteStartData.ADEP.Position.Longitude > -30 AndAlso _
                       AutorouteStartData.DEST.Position.Longitude < -30 Then CheckedOK = True
                End If
            End If
        Catch ex As Exception
            Throw New Exception("clsAutoRoute - CheckNATWestbound", ex)
        End Try
        Return CheckedOK
    End Function

    ''' <summary>
    ''' Mirror of CheckNATWestbound: ADEP west of 30W and DEST east of it, with the same latitude
    ''' rule.
    ''' </summary>
    Public Function CheckNATEastbound(ByVal AutorouteStartData As clsAutorouteStartData) As Boolean
        Dim CheckIfNotAboveNorth As Boolean = False
        Dim CheckedOK As Boolean = False
        Try
            'Check if the current point whae are checking is north of 30N
            If AutorouteStartData.ADEP IsNot Nothing AndAlso AutorouteStartData.ADEP.Position IsNot Nothing AndAlso _
               AutorouteStartData.DEST IsNot Nothing AndAlso AutorouteStartData.DEST.Position IsNot Nothing Then
                If AutorouteStartData.ADEP.Position.Latitude > 0 AndAlso AutorouteStartData.DEST.Position.Latitude > 0 Then
                    If AutorouteStartData.ADEP.Position.Latitude >= 30 OrElse
                       AutorouteStartData.DEST.Position.Latitude >= 30 Then
                        CheckIfNotAboveNorth = True
                    End If
                End If

                If CheckIfNotAboveNorth Then
                    'Check if the current point is crossing GC westside-eastside
                    'point has to be west of -30W to be within EastBound NAT Tracks
                    If AutorouteStartData.ADEP.Position.Longitude < -30 AndAlso _
                       AutorouteStartData.DEST.Position.Longitude > -30 Then CheckedOK = True
                End If
            End If
        Catch ex As Exception
            Throw New Exception("clsAutoRoute - CheckNATEastbound", ex)
        End Try
        Return CheckedOK
    End Function

    Private Sub LoadAUSOTS(autorouteStartData As clsAutorouteStartData)
        Dim AUSOTSItem As clsAUSOTSData
        Dim AUSOTSDictionary As New Dictionary(Of String, clsAUSOTSData)
        Try
            ' Tracks are used only when the ADEP or DEST identifier starts with Y or NZ. Otherwise
            ' neither the file nor the lists are touched.
            If Not CheckAUSOTS(autorouteStartData) Then Exit Sub 'CheckAUSOTS checks if any AUSOTS Tracks should be used. If at least one track should be used, load all others as backup if they are within the same time validity.

            If RaiseActionEvents Then RaiseEvent Autoroute_Action("Loading AUSOTS Tracks")
            If autorouteStartData.Cancelled Then Exit Sub
            If RaiseActionEvents Then RaiseEvent Autoroute_Action("Populating AUSOTSList")

            Dim AusotsPath As String = Path.Combine(GetWXDir(autorouteStartData).FullName, "AUSOTS.PPS")
            Dim ausotsFile As New clsAUSOTSFile
            autorouteStartData.AUSOTSList = ausotsFile.Load(AusotsPath)

            'New dictionary for locating AUSOTS track at quick lookup (Based on ID: Railneck)
            For Each AUSOTSItem In autorouteStartData.AUSOTSList
                ' Dictionary.Add throws on a repeated track ID, which aborts the load.
                AUSOTSDictionary.Add(AUSOTSItem.ID, AUSOTSItem)
            Next

            If RaiseActionEvents Then RaiseEvent Autoroute_Action("Processing AUSOTSList")

            'The ProcessAUSOTS method runs AUSOTS track daily determinations like ATC blockings and adds this to the route variables
            ProcessAUSOTS(autorouteStartData, autorouteStartData.AUSOTSList)

            'Clear List
            If RaiseActionEvents Then RaiseEvent Autoroute_Action("Clear AUSOTSList")
            ' AUSOTSList is emptied and refilled below with only the active tracks. The lookup
            ' built above keeps every loaded track reachable in the meantime.
            autorouteStartData.AUSOTSList.Clear()

            'Now add the track to the right list
            If RaiseActionEvents Then RaiseEvent Autoroute_Action("Adding items from AUSOTSSRSList to SRSList")

            For Each clsSRSDataForAUSOTS As clsSRSData In autorouteStartData.AUSOTSSRSList
                If clsSRSDataForAUSOTS Is Nothing Then Continue For
                'Get the AUSOTSData-item based on clsSRSDataAUSOTS.Identifer
                AUSOTSItem = AUSOTSDictionary.Item(clsSRSDataForAUSOTS.Identifier)
                If AUSOTSItem Is Nothing OrElse
                   Not CheckAUSOTSTrackActive(autorouteStartData, AUSOTSItem) Then Continue For
                'Add AUSOTSItem to AUSOTSList
                autorouteStartData.AUSOTSList.Add(AUSOTSItem)
                'Add clsSRSDataAUSOTS to SRSList
                autorouteStartData.SRSList.Add(clsSRSDataForAUSOTS)
            Next

        Catch ex As Exception
            Throw New Exception("clsAutoRoute - LoadAUSOTS", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Process the current data to SRS-format.
    ''' </summary>
    ''' <param name="autorouteStartData"></param>
    Private Sub ProcessAUSOTS(autorouteStartData As clsAutorouteStartData, ausotsList As List(Of clsAUSOTSData))
        NAVDataHelperInstance.ProcessAUSOTS(autorouteStartData.ADEP, autorouteStartData.DEST, ausotsList,
                                            autorouteStartData.Flightlevel,
                                            autorouteStartData.UseTacanRoutes, autorouteStartData.OrigBLPos,
                                            autorouteStartData.OrigTRPos)
    End Sub

    Private Function CheckAUSOTS(ByVal autorouteStartData As clsAutorouteStartData) As Boolean
        Dim UseAUSOTS As Boolean = False
        Try
            'If either Westbound or Eastbound AUSOTS is possible, return True
            If CheckAUSOTSWestbound(autorouteStartData) OrElse CheckAUSOTSEastbound(autorouteStartData) Then
                UseAUSOTS = True
            End If
            Return UseAUSOTS
        Catch ex As Exception
            Throw New Exception("clsAutoRoute - CheckAUSOTS", ex)
        End Try
    End Function

    Private Function CheckAUSOTSWestbound(ByVal AutorouteStartData As clsAutorouteStartData) As Boolean
        Dim UseAUSOTSWestbound As Boolean = False
        Try
            If AutorouteStartData.ADEP IsNot Nothing AndAlso (AutorouteStartData.ADEP.Id.StartsWith("Y") OrElse _
                                                              AutorouteStartData.ADEP.Id.StartsWith("NZ")) Then _
                UseAUSOTSWestbound = True
            Return UseAUSOTSWestbound
        Catch ex As Exception
            Throw New Exception("clsAutoRoute - CheckAUSOTS", ex)
        End Try
    End Function

    Private Function CheckAUSOTSEastbound(ByVal AutorouteStartData As clsAutorouteStartData) As Boolean
        Dim UseAUSOTSEastbound As Boolean = False
        Try
            If AutorouteStartData.DEST IsNot Nothing AndAlso (AutorouteStartData.DEST.Id.StartsWith("Y") OrElse _
                                                              AutorouteStartData.DEST.Id.StartsWith("NZ")) Then _
                UseAUSOTSEastbound = True
            Return UseAUSOTSEastbound
        Catch ex As Exception
            Throw New Exception("clsAutoRoute - CheckAUSOTS", ex)
        End Try
    End Function

    ''' <summary>
    ''' This function will check if the current AUSOTS track should be in the segment list at the current 
    ''' </summary>
    ''' <param name="AutorouteStartData"></param>
    ''' <param name="AUSOTS"></param>
    Private Function CheckAUSOTSTrackActive(ByVal AutorouteStartData As clsAutorouteStartData,
                                            ByVal AUSOTS As clsAUSOTSData) As Boolean
        Try
            If RaiseActionEvents Then RaiseEvent Autoroute_Action("Checking if AUSOTS Track are active")
            Dim AirOTS As Boolean
            ' The westbound check is chosen whenever ADEP starts with Y or NZ, even if DEST does
            ' too. It tests the departure time STD; the other case tests a time near arrival.
            If CheckAUSOTSWestbound(AutorouteStartData) Then
                If RaiseActionEvents Then RaiseEvent Autoroute_Action("Westbound AUSOTS Tracks used - Checking Validity Time")

                ' Times are compared as yyyyMMddHHmm text. Fixed-width digit strings sort in the
                ' same order as the times they encode, so this holds only if ValidFrom and ValidTo
                ' use the same 12-digit form. Both bounds are inclusive.
                If AutorouteStartData.STD.ToString("yyyyMMddHHmm") >= AUSOTS.ValidFrom AndAlso AutorouteStartData.STD.ToString("yyyyMMddHHmm") <= AUSOTS.ValidTo Then _
                    AirOTS = True
            Else
                If RaiseActionEvents Then RaiseEvent Autoroute_Action("Eastbound AUSOTS Tracks used - Checking Validity Time")

                ' This is STD plus the full ADEP-DEST great-circle flying time at Speed, with
                ' GCTimeToPos read as minutes. One hour is taken off below, so the track window
                ' must contain the time one hour before the estimated arrival.
                Dim TimeToStartOfAusots As DateTime =
                        AutorouteStartData.STD.AddMinutes(
                            AutorouteStartData.ADEP.Position.GCTimeToPos(AutorouteStartData.DEST.Position,
                                                                         AutorouteStartData.Speed))

                If TimeToStartOfAusots.AddHours(-1).ToString("yyyyMMddHHmm") >= AUSOTS.ValidFrom AndAlso _
                   TimeToStartOfAusots.AddHours(-1).ToString("yyyyMMddHHmm") <= AUSOTS.ValidTo Then _
                    AirOTS = True
            End If


            Return AirOTS

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Private Sub LoadPACOTS(AutorouteStartData As clsAutorouteStartData)
        Try
            If RaiseActionEvents Then RaiseEvent Autoroute_Action("Loading PACOTS Tracks")
            If AutorouteStartData.Cancelled Then Exit Sub
            If RaiseActionEvents Then RaiseEvent Autoroute_Action("Processing PACOTSList")

            If RaiseActionEvents Then RaiseEvent Autoroute_Action("Adding items from PACOTSSRSList to SRSList")
            If Not AutorouteStartData.PACOTSSRSList Is Nothing Then
                LogManager.GetLogger(GetType(AutorouteNAVDataHelper)).DebugFormat("Adding " & AutorouteStartData.PACOTSSRSList.Count.ToString() & " SRS items from Pacots data to SRS List")
            End If

            'From AutorouteData
            For Each clsSRSDataPACOTS As clsSRSData In AutorouteStartData.PACOTSSRSList
                If clsSRSDataPACOTS Is Nothing Then Continue For
                ' Entries without points are skipped, so FirstPointId and LastPoint below always
                ' have points to read.
                If clsSRSDataPACOTS.SRSPoints Is Nothing OrElse Not clsSRSDataPACOTS.SRSPoints.Any Then
                    LogManager.GetLogger(GetType(AutorouteNAVDataHelper)).DebugFormat("Skipping: " & clsSRSDataPACOTS.Identifier & " - reason: Missing points")
                    Continue For
                Else
                    If RaiseActionEvents Then RaiseEvent Autoroute_Action("Adding " & clsSRSDataPACOTS.Identifier & " from PACOTSSRSList to SRSList")
                    If RaiseActionEvents Then RaiseEvent Autoroute_Action(clsSRSDataPACOTS.FirstPointId() & "-" & clsSRSDataPACOTS.LastPoint().ID)

                End If


                AutorouteStartData.SRSList.Add(clsSRSDataPACOTS)
            Next

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' TRACKE.PPS, TRACKC.PPS and AUSOTS.PPS are all read from this directory.
    ''' </summary>
    Private Shared Function GetWXDir(autorouteStartData As clsAutorouteStartData) As DirectoryInfo
        Return _
            New DirectoryInfo(autorouteStartData.WXDirectoryPath)
    End Function

    ''' <summary>
    '''     Go throug the SID and Airway data in the PathCalculation Database and adds all found Arr Points and STARs to the Route Variables
    ''' </summary>
    Private Sub LoadSTAR(ByRef autorouteStartData As clsAutorouteStartData)

        Try
            If autorouteStartData.Cancelled Then Exit Sub

            'Load all STAR from SQL for ICAO
            If RaiseActionEvents Then RaiseEvent Autoroute_Action("Loading STARs from SQL")
            ' STARs and arrival points for DEST go through the same path expansion below.
            Dim starList As List(Of ESIDSTAR) = NAVDataHelperInstance.GetSTARsForAirport(autorouteStartData.DEST.Id).
                ToList()
            starList.AddRange(NAVDataHelperInstance.GetArrPointsForAirport(autorouteStartData.DEST.Id))

            RaiseEvent Autoroute_Action($"Found {starList.Count} STARs")

            For STARNo As Integer = 0 To starList.Count - 1
                Dim star As ESIDSTAR = starList(STARNo)
                'Star Loaded from sql.  Get runways associated with this star.
                For Each runway As ERunway In star.RunwayConnections
                    'Get complete paths form STARSTARPoints to all possible runways (ICAO)
                    Dim paths As List(Of ESIDSTARMultiPartPath) = star.GetCompletePaths(runway, False)
                    If paths Is Nothing OrElse Not paths.Any Then Continue For
                    For Each multiPartPath In paths
                        If multiPartPath Is Nothing OrElse Not multiPartPath.Any() Then Continue For
                        Dim startPoint As IPoint = multiPartPath.FirstPoint()
                        ' When the first of several parts is NoATC and the remaining parts contain
                        ' no NoATC part, the entry point moves to the first point of the second
                        ' part. If NoATC parts remain, the path's own first point is kept.
                        If (multiPartPath.Paths.Any(Function(p) p.Part.ByATCOnly = ByATCType.NoATC) AndAlso
                            multiPartPath.Paths.Count > 1 AndAlso
                            multiPartPath.Paths.First().Part.ByATCOnly = ByATCType.NoATC) Then
                            'V1 - Don't include STARS that start with a bypoint
                            Dim newPaths As List(Of ESIDSTARPath) = GetAllPathsButFirst(multiPartPath.Paths)
                            If newPaths.Any(Function(p) p.Part.ByATCOnly = ByATCType.NoATC) = False Then
                                startPoint = newPaths.First().Points.First()
                            End If
                        End If
                        If (startPoint IsNot Nothing) Then
                            Dim pointIdentifier As String = startPoint.Identifier
                            If (IsSTARAvailable(autorouteStartData, star.Identifier, pointIdentifier)) Then _
                                AddStar(autorouteStartData, pointIdentifier,
                                        New clsPosition(startPoint.Position.Latitude, startPoint.Position.Longitude))
                        End If
                    Next

                Next
            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The same rules as IsSIDAvailable, applied to NoUseStarList and DEST.
    ''' </summary>
    Private Function IsSTARAvailable(autorouteStartData As clsAutorouteStartData, starId As String, pointId As String _
        ) As Boolean
        Try
            If String.IsNullOrEmpty(starId) AndAlso String.IsNullOrEmpty(pointId) Then Return False
            If autorouteStartData.NoUseStarList Is Nothing OrElse
               Not autorouteStartData.NoUseStarList.Any(
                   Function(n) n.AirportIdentifier = autorouteStartData.DEST.Id) Then Return True
            Return _
                Not autorouteStartData.NoUseStarList.Where(
                    Function(n) n.AirportIdentifier = autorouteStartData.DEST.Id AndAlso
                                (Not String.IsNullOrEmpty(n.ProcedureIdentifier) OrElse
                                 Not String.IsNullOrEmpty(n.EnroutePointIdentifier))).Any(
                        Function(n) _
                            ((Not String.IsNullOrEmpty(n.ProcedureIdentifier)) AndAlso n.ProcedureIdentifier = starId) OrElse
                            ((Not String.IsNullOrEmpty(n.EnroutePointIdentifier)) AndAlso n.EnroutePointIdentifier = pointId))
        Catch ex As Exception
            Throw New Exception("STARData - IsSTARAvailable", ex)
        End Try
    End Function

    Private Sub AddStar(AutorouteStartData As clsAutorouteStartData, ByVal ArrPointId As String,
                        ByVal ArrPointPos As clsPosition)
        Try

            ' Arrival points are keyed by identifier. When several STARs or runways start at the
            ' same identifier, the first position is kept and later ones are ignored.
            If Not AutorouteStartData.ArrPoints.ContainsKey(ArrPointId) Then
                AutorouteStartData.ArrPoints.Add(ArrPointId, ArrPointPos)
                RaiseEvent Autoroute_Action(String.Format("Added {0}-{1} to AutorouteStartData.ArrPoints",
                                                          ArrPointId,
                                                          ArrPointPos.ToString(clsPosition.PositionFormats.DecimalDegrees)))
            End If

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    '''     Get the UTC ETO time when GC route is at 30 West latitude
    ''' </summary>
    Public Function GetTimeGCCrossing30West(ByVal AutorouteStartData As clsAutorouteStartData) As DateTime
        ' STD plus the great-circle flying time from ADEP to the crossing at Speed, with
        ' GCTimeToPos read as minutes.
        Dim AtTime As DateTime
        Try
            'Find latitude 30 West posiiton
            Dim HitPosition As clsPosition = GetPositionGCCrossing30West(AutorouteStartData)

            'Calculate time difference from ADEP to the GCCrossing30W (from ADEP started at STD)
            AtTime = AutorouteStartData.STD.AddMinutes(
                AutorouteStartData.ADEP.Position.GCTimeToPos(HitPosition, AutorouteStartData.Speed))

            Return AtTime
        Catch ex As Exception
            Throw New Exception("AutorouteClasses - AutorouteShared", ex)
        End Try
    End Function

    Private Function GetPositionGCCrossing30West(ByVal AutorouteStartData As clsAutorouteStartData) As clsPosition
        Dim Count As Integer
        ' This is the number of steps along the great circle; the loop asks for samples 1 to
        ' Precision - 1. The crossing latitude comes from the first sample past 30W and is not
        ' interpolated, so its accuracy is bounded by the step size.
        Dim Precision As Integer = 300
        Dim PrevPosition, CurrentPosition, HitPosition As clsPosition
        Try
            'Only if CrossingGC is true
            If AutorouteStartData.ADEP IsNot Nothing AndAlso AutorouteStartData.DEST IsNot Nothing Then
                ' AndAlso binds tighter than OrElse, so the two latitude tests belong only to the
                ' first alternative. ADEP east of 30W with DEST west of it needs both latitudes
                ' above 0. The opposite direction is accepted at any latitude.
                If AutorouteStartData.ADEP.Position.Latitude > 0 AndAlso AutorouteStartData.DEST.Position.Latitude > 0 AndAlso
                   AutorouteStartData.ADEP.Position.Longitude > -30 AndAlso
                   AutorouteStartData.DEST.Position.Longitude < -30 OrElse
                   AutorouteStartData.ADEP.Position.Longitude < -30 AndAlso
                   AutorouteStartData.DEST.Position.Longitude > -30 Then
                    AutorouteStartData.ADEP.Position.CourseTo(AutorouteStartData.DEST.Position)

                    'L30 is needed to calculate the exact position for the GC crossing the -30W lat (between noted position and next position)
                    PrevPosition = AutorouteStartData.ADEP.Position

                    'Find the latitude 30 West position
                    For Count = 1 To Precision - 1
                        CurrentPosition = _
                            AutorouteStartData.ADEP.Position.FindIntermediateGCPosition(
                                AutorouteStartData.DEST.Position,
                                Count, Precision)
                        If PrevPosition.Longitude < -30 AndAlso
                           CurrentPosition.Longitude > -30 Then
                            HitPosition = New clsPosition(CurrentPosition.Latitude, -30)
                            Exit For
                        ElseIf PrevPosition.Longitude > -30 AndAlso
                               CurrentPosition.Longitude < -30 Then
                            HitPosition = New clsPosition(CurrentPosition.Latitude, -30)
                            Exit For
                        End If
                        PrevPosition = CurrentPosition
                    Next
                End If
            End If
            ' Nothing when the test above rejects the pair or no pair of samples straddles 30W.
            Return HitPosition
        Catch ex As Exception
            Throw New Exception("AutorouteClasses - AutorouteShared", ex)
        End Try
    End Function

    ''' <summary>
    '''     Determine if the NAT Tracks should be used.
    '''     NAT-Tracks are only used if the GC-line from ADEP to DEST is within latitude 28-71. Otherwise the aircraft
    '''     will not encounter the NAT-tracks.
    ''' </summary>
    ''' <param name="AutorouteStartData">Reference to the AutoRoute instance. User defined inputs and program variables.</param>
    Public Sub SetUseNatTracks(ByRef AutorouteStartData As clsAutorouteStartData)
        'SECTION - Dont load any NAT-Tracks if the flightlevel is below 285 or above 420
        Try
            ' Levels 285 and 420 are still allowed. If ADEP, DEST or either position is missing,
            ' UseNATTracks keeps its previous value. The latitude rule applied is the one in
            ' CheckNATWestbound and CheckNATEastbound.
            If AutorouteStartData.Flightlevel < 285 OrElse AutorouteStartData.Flightlevel > 420 Then
                AutorouteStartData.UseNATTracks = False
            ElseIf AutorouteStartData.ADEP IsNot Nothing AndAlso AutorouteStartData.DEST IsNot Nothing AndAlso _
               AutorouteStartData.ADEP.Position IsNot Nothing AndAlso AutorouteStartData.DEST.Position IsNot Nothing Then
                'Is it possible that the current NAT-track is WestBound or EastBound?

                If CheckNATWestbound(AutorouteStartData) Then
                    'WestBound
                    AutorouteStartData.UseNATTracks = True
                ElseIf CheckNATEastbound(AutorouteStartData) Then
                    'EastBound
                    AutorouteStartData.UseNATTracks = True
                Else
                    AutorouteStartData.UseNATTracks = False
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    Friend Function GetFromItemList(ByVal autorouteStartData As clsAutorouteStartData) _
    As List(Of AutorouteDeparturePoint)
        Try
            Dim shortDepPointList As New List(Of AutorouteDeparturePoint)
            Dim depPointListWithAirways As New List(Of AutorouteDeparturePoint)
            Dim fullDepPointList As List(Of AutorouteDeparturePoint) = GetInitialDepPointList(autorouteStartData)

            'Remove all dep points without airways
            For Each dep As AutorouteDeparturePoint In fullDepPointList
                ' Points with no airway text are kept, but they are placed after all points that
                ' have airways.
                If HasAirways(dep.Point) Then
                    depPointListWithAirways.Add(dep)
                Else
                    shortDepPointList.Add(dep)
                End If
            Next
            'Add shortlist below longList [shortlist only contain a few items]
            fullDepPointList.Clear()
            fullDepPointList.AddRange(depPointListWithAirways)
            depPointListWithAirways.Clear()

            'Sort the list
            Dim prevLowestVal As Double = -1
            For Each dep As AutorouteDeparturePoint In fullDepPointList
                Dim total As Double = autorouteStartData.ADEP.Position.GCDistanceTo(dep.Position) _
                                      + CalculateDistance(dep.Position, autorouteStartData.EndPosition)

                ' prevLowestVal = -1 means nothing has been placed yet; distance totals are never
                ' negative, so it cannot clash with a real total. This is not a full sort. A point
                ' goes to the front only if it beats the lowest total seen so far; otherwise it is
                ' appended. Totals 500, 400, 450, 300 end up as 300, 400, 500, 450, so only the
                ' first entry is sure to be the lowest.
                If Math.Abs(prevLowestVal - (-1)) < Double.Epsilon OrElse total < prevLowestVal Then
                    depPointListWithAirways.Insert(0, dep)
                    prevLowestVal = total
                Else
                    depPointListWithAirways.Add(dep)
                End If
            Next
            'Add the list with airways back to the full list
            depPointListWithAirways.AddRange(shortDepPointList)

            If autorouteStartData.ShouldAddAdepDepPoint Then
                'Then add the closes airport Id and coords to the list if it's not already in there
                Dim depPoint As AutorouteDeparturePoint = GetClosestDepPoint(autorouteStartData.ADEP.Position)
                ' The point is added only when the closest navaid is less than 5 from ADEP. It
                ' goes to the very end, after the points without airways.
                If depPoint IsNot Nothing AndAlso depPoint.Position.GCDistanceTo(autorouteStartData.ADEP.Position) <
                   5 Then depPointListWithAirways.Add(depPoint)
            End If
            Return depPointListWithAirways
        Catch ex As Exception

            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Nothing and an empty airway string both count as having no airways.
    ''' </summary>
    Public Function HasAirways(ByVal navMapItem As IPoint) As Boolean
        Dim Airways As String
        If navMapItem Is Nothing Then Return False
        Airways = NAVDataHelperInstance.GetAirwaysFromPointId(navMapItem.PointId)
        If String.IsNullOrEmpty(Airways) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' These points have already passed IsSIDAvailable. When none survives AddDepPointToList, the
    ''' radius search without SIDs is used instead.
    ''' </summary>
    Private Function GetDepPointListFromSidPoints(sidPoints As List(Of AutorouteDeparturePoint)) _
    As List(Of AutorouteDeparturePoint)
        Dim tempPointList As New List(Of AutorouteDeparturePoint)

        If AutorouteShared.RaiseActionEvents Then RaiseEvent Autoroute_Action("GetInitialDepPointList - SIDPoints found")
        For Each sidPointItem As AutorouteDeparturePoint In sidPoints

            If sidPointItem Is Nothing Then Continue For
            'Find all the NAV aids before the SID Point, and add it to the TempPointList if it is within MaxDistance of ADES

            'NAVList IN SQLNAVHelper
            RaiseEvent Autoroute_Action("GetInitialDepPointList - Getting ClosestNAV")
            RaiseEvent Autoroute_Action("GetInitialDepPointList - P.Position: " & sidPointItem.Position.ToString)
            RaiseEvent Autoroute_Action("GetInitialDepPointList - FindNAVPrecision: " & AutorouteStartData.FindNAVPrecision.ToString)
            If sidPointItem Is Nothing Then
                RaiseEvent Autoroute_Action("GetInitialDepPointList - No NAV Items found near sidPointItem.Position: " & sidPointItem.Position.ToString)
            Else
                If sidPointItem.SID Is Nothing Then RaiseEvent Autoroute_Action("GetInitialDepPointList - SID is nothing - using NAV aid")
                AddDepPointToList(sidPointItem, tempPointList)
            End If

        Next sidPointItem

        If tempPointList.Count = 0 Then tempPointList = GetDepPointListWithNoSidPoints()

        Return tempPointList

    End Function

    Private Sub AddDepPointToList(ByVal DepPointItem As AutorouteDeparturePoint,
                                  ByVal DepPointList As List(Of AutorouteDeparturePoint))
        If DepPointList Is Nothing Then DepPointList = New List(Of AutorouteDeparturePoint)

        ' ADEP-point-EndPosition must not exceed MaxDistance. A point over the limit is neither
        ' added nor able to act as the ViaList point.
        If AutorouteStartData.ADEP.Position.GCDistanceTo(DepPointItem.Position) + DepPointItem.Position.GCDistanceTo(AutorouteStartData.EndPosition) _
            <= AutorouteStartData.MaxDistance Then

            If ListContainsPoint(AutorouteStartData.NotViaList, DepPointItem) = False Then
                'This is fine, so add it to the list
                RaiseEvent Autoroute_Action("GetInitialDepPointList - Adding NAV aid to TempPointList")
                DepPointList.Add(DepPointItem)
            End If

            ' This test runs after the NotViaList test, so a point in both lists is still added
            ' here. Clearing removes only earlier points. Points passed in later calls are still
            ' appended after it, so a ViaList point ends up first but not necessarily alone.
            If ListContainsPoint(AutorouteStartData.ViaList, DepPointItem) Then
                'If the ViaList contains this ID, it should be the first on the list, so clear first
                RaiseEvent Autoroute_Action("GetInitialDepPointList - ViaList contains NAV aid - TempPointList is cleared and NAV aid is added as only dep-option")
                DepPointList.Clear()
                'Add the NAV aid to the depPointList
                DepPointList.Add(DepPointItem)
            End If

        End If
    End Sub

    Private Function GetDepPointListWithNoSidPoints() As List(Of AutorouteDeparturePoint)
        Dim tempPointList As New List(Of AutorouteDeparturePoint)
        Dim InitialSearchRadius As Integer
        Dim ExpandedSearchRadius As Integer
        Dim ADESDirection As Double
        Dim RefPos As clsPosition

        If AutorouteShared.RaiseActionEvents Then RaiseEvent Autoroute_Action("GetInitialDepPointList - Getting SIDDist")
        'Step 1 - Find the distance from ADEP to ADES

        'Set the SearchRadius
        InitialSearchRadius = CInt(AutorouteStartData.ADEP.Position.GCDistanceTo(AutorouteStartData.DEST.Position)/10)
        ' One tenth of the ADEP-DEST distance, capped at 45, then widened by 15. A distance of 300
        ' gives 30 and 45; 600 gives 60, capped to 45, and 60. CInt rounds halves to even.
        If InitialSearchRadius > 45 Then InitialSearchRadius = 45
        'Expand search radius by 15 nm
        ExpandedSearchRadius = InitialSearchRadius + 15

        'We want all navaids withing a circle with given radius from a point 80 miles from ADEP in the direction of ADES,
        '(since SIDs seldom covers points where the angle between the heading is greater than 80 degrees from ADEP to point,)
        'Get RefPos
        If AutorouteShared.RaiseActionEvents Then RaiseEvent Autoroute_Action("GetInitialDepPointList - Finding RefPos")
        ADESDirection = AutorouteStartData.ADEP.Position.CourseTo(AutorouteStartData.DEST.Position)
        RefPos = AutorouteStartData.ADEP.Position.DistanceCourse(InitialSearchRadius, ADESDirection)

        'Load list of IPoint from SQL Nav database
        If (AutorouteShared.RaiseActionEvents) Then _
            RaiseEvent Autoroute_Action(
                "GetInitialDepPointList - No SIDPoints found - Creating NAVList - Distance 'Radius' NM from ADEP")

        ' This first search is centred on ADEP itself and uses the widened radius.
        Dim navList As List(Of IPoint) = LoadNAVFromSQL(AutorouteStartData.OrigBLPos, AutorouteStartData.OrigTRPos,
                                                            AutorouteStartData.ADEP.Position, ExpandedSearchRadius)

        ' Fewer than three candidates triggers one wider search, and its result is used as it is.
        If _
            navList.Count _
            < 3 Then
            'Should NOT be small... might have some sort of CIRCULAR AREA instead...
            'Increase the search radius
            If AutorouteShared.RaiseActionEvents Then RaiseEvent Autoroute_Action("GetInitialDepPointList - Finding New RefPos")

            ExpandedSearchRadius = 135
            ' The second search is centred on a point along the course to DEST, half the ADEP-DEST
            ' distance out. That offset is fixed at 135 once the distance exceeds 270, and the
            ' radius is the offset plus 15. A distance of 200 gives a centre 100 out and a radius
            ' of 115; 1000 gives 135 and 150.
            If AutorouteStartData.ADEP.Position.GCDistanceTo(AutorouteStartData.DEST.Position) > ExpandedSearchRadius*2 Then
                ' Getting error when ADEP and ADES are far from each other 
                ' (distance returned by GCDistanceTo is greater than wanted radius).
                ' DistanceCourse() then throws exception pos must be within radius from initial pos.
                ' This is an attempt to get around that problem.
                InitialSearchRadius = ExpandedSearchRadius
            Else
                InitialSearchRadius =
                    CInt(AutorouteStartData.ADEP.Position.GCDistanceTo(AutorouteStartData.DEST.Position)/2)
            End If

            ExpandedSearchRadius = InitialSearchRadius + 15
            'Get RefPos
            RefPos = AutorouteStartData.ADEP.Position.DistanceCourse(InitialSearchRadius, ADESDirection)

            'Load list of NAVAIDs from SQL Nav database (with greater search radius)
            If AutorouteShared.RaiseActionEvents Then _
                RaiseEvent _
                Autoroute_Action(
                    "GetInitialDepPointList - No SIDPoints found - Creating NAVList - Distance 'Radius' NM from RefPos")
            navList = LoadNAVFromSQL(AutorouteStartData.OrigBLPos, AutorouteStartData.OrigTRPos, RefPos,
                                     ExpandedSearchRadius)
        End If

        If (AutorouteShared.RaiseActionEvents) Then _
            RaiseEvent Autoroute_Action("GetInitialDepPointList - Creating TempPointList from NAVList")

        'Create TempPointList from NAVList
        For Each p In navList
            If ListContainsPoint(AutorouteStartData.NotViaList, p) = False Then
                tempPointList.Add(New AutorouteDeparturePoint(p))
            End If
            ' Unlike the SID path, a ViaList match here ends the loop, so the returned list holds
            ' only that point. It also wins over NotViaList, because this test comes after the
            ' exclusion.
            If ListContainsPoint(AutorouteStartData.ViaList, p) Then
                ' Only dep point
                tempPointList.Clear()
                tempPointList.Add(New AutorouteDeparturePoint(p))
                Exit For
            End If
        Next
        Return tempPointList
    End Function


    Private Function LoadNAVFromSQL(origBlPos As clsPosition, origTrPos As clsPosition, position As clsPosition,
                                    precision As Integer) As List(Of IPoint)
        If position Is Nothing Then Return New List(Of IPoint)
        ' Only waypoints inside the OrigBLPos-OrigTRPos box are considered. The circle filter
        ' below is strict: a point exactly at precision is dropped, and one without a position is
        ' skipped.
        Dim allWaypoints = NAVDataHelperInstance.GetNearbyWaypoints(origBlPos, origTrPos, False)
        Dim result = allWaypoints.Where(
            Function(n) _
                (n.Position IsNot Nothing AndAlso
                 CalculateDistance(n.Position, position) < precision)).ToList()

        Return result
    End Function

    Private Function CalculateViaDistance(fromPos As clsPosition, toPos As clsPosition, viaPos As clsPosition) As Double
        Return fromPos.GCDistanceTo(viaPos) + viaPos.GCDistanceTo(toPos)
    End Function

#Region "INITIALDEPPOINT"

    ''' <summary>
    '''     This version is the pending new version of CalculateDistance which allows for greater precision
    ''' </summary>
    ''' <param name="fromPosition"></param>
    ''' <param name="toPosition"></param>
    Private Function CalculateDistance(fromPosition As ISphericalCoordinate, toPosition As clsPosition) As Double
        If fromPosition Is Nothing OrElse toPosition Is Nothing Then Return 0

        Return CalculateDistance(New clsPosition(fromPosition.Latitude, fromPosition.Longitude), toPosition)
    End Function

    ''' <summary>
    '''     This version is the pending new version of CalculateDistance which allows for greater precision
    ''' </summary>
    ''' <param name="fromPosition"></param>
    ''' <param name="toPosition"></param>
    Private Function CalculateDistance(fromPosition As clsPosition, toPosition As ISphericalCoordinate) As Double
        If fromPosition Is Nothing OrElse toPosition Is Nothing Then Return 0

        Return CalculateDistance(fromPosition, New clsPosition(toPosition.Latitude, toPosition.Longitude))
    End Function

    ''' <summary>
    '''     This version is the pending new version of CalculateDistance which allows for greater precision
    ''' </summary>
    ''' <param name="fromPosition"></param>
    ''' <param name="toPosition"></param>
    Private Function CalculateDistance(fromPosition As ISphericalCoordinate, toPosition As ISphericalCoordinate) _
    As _
    Double
        If fromPosition Is Nothing OrElse toPosition Is Nothing Then Return 0

        Return CalculateDistance(New clsPosition(fromPosition.Latitude, fromPosition.Longitude),
                                 New clsPosition(toPosition.Latitude, toPosition.Longitude))
    End Function

    ''' <summary>
    '''     This version of CalculateDistance works on full precision
    ''' </summary>
    ''' <param name="fromPosition"></param>
    ''' <param name="toPosition"></param>
    Private Shared Function CalculateDistance(fromPosition As clsPosition, toPosition As clsPosition) As Double
        ' Every CalculateDistance overload returns 0 when either side is Nothing. A missing
        ' position therefore passes every "closer than" test in this class.
        If fromPosition Is Nothing OrElse toPosition Is Nothing Then Return 0
        Return (fromPosition.GCDistanceTo(toPosition))
    End Function


#End Region

#Region "SIDDistance"

    ''' <summary>
    '''     Finds the NDB or VOR/DME navaid closest to the given position and returns it as a departure point
    ''' </summary>
    ''' <param name="position"></param>
    Private Function GetClosestDepPoint(position As clsPosition) As AutorouteDeparturePoint
        Dim navList As New List(Of IPoint)
        Dim availableNavaids As IEnumerable(Of IPoint) = NAVDataHelperInstance.GetNearbyWaypoints(
            AutorouteStartData.OrigBLPos, AutorouteStartData.OrigTRPos, False)
        ' Only NDBs and VHF navaids of type VOR_DME or DME qualify.
        navList.AddRange(availableNavaids.OfType(Of ENDBNavaid)())
        'Next add the VHF navaids that are of type VOR+DME or DME
        navList.AddRange(
            availableNavaids.OfType(Of EVHFNavaid)().Where(
                Function(v) _
                    v.Type = EVHFNavaid.VHFType.VORDME OrElse
                    v.Type = EVHFNavaid.VHFType.DME))

        Dim foundPointItem As AutorouteDeparturePoint = Nothing
        Dim foundPointDist As Double
        Dim calcDist As Double

        ' An empty list goes through the loop below and returns Nothing. A single candidate is
        ' returned without measuring its distance.
        If navList Is Nothing Then
            Return foundPointItem
        ElseIf navList.Count = 1 Then
            Return New AutorouteDeparturePoint(navList.Item(0))
        Else
            'Finding closest point
            foundPointDist = -1
            For Each point As IPoint In navList
                calcDist = CalculateDistance(position, point.Position)
                ' -1 means no candidate yet. Later points replace the current one only when
                ' strictly closer, so ties keep the earlier point.
                If calcDist < foundPointDist OrElse foundPointDist = -1 Then
                    foundPointItem = New AutorouteDeparturePoint(point)
                    foundPointDist = calcDist
                End If
            Next
            Return foundPointItem
        End If
    End Function

    Private Function GetSIDPointsList(ByVal autorouteStartData As clsAutorouteStartData) _
    As List(Of AutorouteDeparturePoint)
        Dim sidPointsList As New Dictionary(Of Integer, AutorouteDeparturePoint)()
        Try
            Dim sidsAndDepPoints As List(Of SidStarWrapper) = New List(Of SidStarWrapper)()
            Dim sidList As IEnumerable(Of SidStarWrapper) = GetSIDListForAirport(autorouteStartData.ADEP.Id)
            If sidList IsNot Nothing Then sidsAndDepPoints.AddRange(sidList)
            sidsAndDepPoints.AddRange(GetDepPointsForAirport(autorouteStartData.ADEP.Id))
            If sidsAndDepPoints.Any() = False Then Return sidPointsList.Values.ToList()


            For Each sidOrDepWithEnroutePoint As SidStarWrapper In sidsAndDepPoints
                ' Points are keyed by enroute point Id, so the first usable SID or departure point
                ' that reaches a point wins. SIDs are listed before departure points and therefore
                ' take precedence. An excluded SID does not reserve its point, because the
                ' availability test comes after this check.
                If sidPointsList.ContainsKey(sidOrDepWithEnroutePoint.EnroutePoint.Id) Then Continue For
                'This finds all the SQL SID.
                If IsSIDAvailable(autorouteStartData, sidOrDepWithEnroutePoint.Identifier,
                                  sidOrDepWithEnroutePoint.EnroutePoint.Identifier) Then
                    Dim depPointItem As New AutorouteDeparturePoint(sidOrDepWithEnroutePoint)
                    sidPointsList.Add(sidOrDepWithEnroutePoint.EnroutePoint.Id, depPointItem)
                End If
            Next
            Return sidPointsList.Values.ToList()

        Catch ex As Exception
            Throw New Exception("PPSData - SQLData - GetSIDPointsList", ex)
        End Try
    End Function
#End Region

#Region "CODEDIRECTLYFROMENTITYFRAMEWORKORDBCONTEXT"

    ''' <summary>
    ''' An empty identifier returns an empty list without querying.
    ''' </summary>
    Private Function GetSIDListForAirport(airportICAOIdentifier As String) As IEnumerable(Of SidStarWrapper)
        Dim toReturn As New List(Of SidStarWrapper)()
        If String.IsNullOrEmpty(airportICAOIdentifier) Then Return toReturn
        Dim sidAndStarList As IEnumerable(Of ESIDSTAR) = NAVRepo.GetSIDListForAirport(airportICAOIdentifier, Nothing, False, "")

        Return GetSidStarWrapperCollection(sidAndStarList)
    End Function

    ''' <summary>
    '''     This will simply return all deppoints found for the current airport
    ''' </summary>
    ''' <param name="airportICAOIdentifier"></param>
    Private Function GetDepPointsForAirport(airportICAOIdentifier As String) As IEnumerable(Of SidStarWrapper)
        Dim toReturn As New List(Of SidStarWrapper)()
        If String.IsNullOrEmpty(airportICAOIdentifier) Then Return toReturn
        Dim depPointList As IEnumerable(Of ESIDSTAR) = NAVRepo.GetDepPointsForAirport(airportICAOIdentifier)

        Return GetSidStarWrapperCollection(depPointList)
    End Function

    ''' <summary>
    '''     This wil convert the SIDSTAR list to a list of SidStarWrapper where the EnroutePoint is the
    '''     endpoint of the SID
    ''' </summary>
    ''' <param name="sidList"></param>
    Private Function GetSidStarWrapperCollection(sidList As IEnumerable(Of ESIDSTAR)) As IEnumerable(Of SidStarWrapper)
        ' Each runway connection and each complete path gives its own wrapper, so one procedure
        ' can yield several enroute points.
        Dim toReturn As New List(Of SidStarWrapper)()
        If sidList Is Nothing Then Return toReturn
        For Each sid As ESIDSTAR In sidList
            For Each runway As ERunway In sid.RunwayConnections
                Dim paths As List(Of ESIDSTARMultiPartPath) = sid.GetCompletePaths(runway, False)
                For Each multiPartPath In paths
                    If multiPartPath IsNot Nothing AndAlso multiPartPath.Any Then
                        Dim wrapper = New SidStarWrapper(sid, runway, multiPartPath.LastPoint())
                        ' A path with any NoATC part is kept only when it has more than one part,
                        ' the last part is NoATC and no other part is. It then ends at the last
                        ' point of the part before the last one. A NoATC part anywhere else drops
                        ' the path. Paths without NoATC parts end at their own last point.
                        If multiPartPath.Paths.Any(Function(p) p.Part.ByATCOnly = ByATCType.NoATC) Then
                            If multiPartPath.Paths.Count > 1 AndAlso multiPartPath.Paths.Last().Part.ByATCOnly = ByATCType.NoATC Then
                                'V2 - Don't add the last point to the SIDPoints if it's not a VMCR part
                                Dim newPaths As List(Of ESIDSTARPath) = GetAllPathsButLast(multiPartPath.Paths)
                                If newPaths.Any(Function(p) p.Part.ByATCOnly = ByATCType.NoATC) = False Then
                                    Dim lastPoint As ESIDSTARPoint = newPaths.Last().Points.Last()
                                    wrapper = New SidStarWrapper(sid, runway, lastPoint)
                                    toReturn.Add(wrapper)
                                End If
                            End If
                        Else
                            toReturn.Add(wrapper)
                        End If
                    End If
                Next
            Next
        Next
        Return toReturn
    End Function

    Private Function GetAllPathsButLast(paths As List(Of ESIDSTARPath)) As List(Of ESIDSTARPath)
        Dim toReturn As New List(Of ESIDSTARPath)()
        If paths Is Nothing OrElse paths.Any = False Then Return toReturn
        ' A single part comes back as the same list instance, not a copy, with nothing removed.
        ' The callers here only use this with more than one part.
        If paths.Count = 1 Then Return paths
        toReturn.AddRange(paths)
        toReturn.RemoveAt(toReturn.Count - 1)
        Return toReturn
    End Function

    Private Function GetAllPathsButFirst(paths As List(Of ESIDSTARPath)) As List(Of ESIDSTARPath)
        Dim toReturn As New List(Of ESIDSTARPath)()
        If paths Is Nothing OrElse paths.Any = False Then Return toReturn
        ' A single part comes back as the same list instance, not a copy, with nothing removed.
        ' The callers here only use this with more than one part.
        If paths.Count = 1 Then Return paths
        toReturn.AddRange(paths)
        toReturn.RemoveAt(0)
        Return toReturn
    End Function

#End Region

#Region "HELPERMETHODS"

    ''' <summary>
    ''' A Nothing departure point is never reported as contained.
    ''' </summary>
    Private Function ListContainsPoint(ByVal List As List(Of IPoint), ByVal depPoint As AutorouteDeparturePoint) _
    As Boolean
        If depPoint Is Nothing Then Return False
        Return ListContainsPoint(List, depPoint.Point)
    End Function

    Private Function ListContainsPoint(list As List(Of IPoint), point As IPoint) As Boolean
        Dim ContainsPoint As Boolean = False
        Try
            For Each pointItem As IPoint In list
                ' A match needs the same Identifier and a distance under 1. CalculateDistance
                ' returns 0 when either position is Nothing, so a point without a position matches
                ' on its identifier alone. The list must not be Nothing; if it is, the loop throws
                ' and the error is rewrapped.
                If pointItem IsNot Nothing AndAlso pointItem.Identifier = point.Identifier AndAlso
                   CalculateDistance(pointItem.Position, point.Position) < 1 Then
                    ContainsPoint = True
                    Exit For
                End If
            Next
            Return ContainsPoint
        Catch ex As Exception
            Throw New Exception("AutorouteNAVDataHelper - ListContainsPoint", ex)
        End Try
    End Function

    ''' <summary>
    '''     This method will sort a list containing points based on their distance from ADEP
    '''     so that the point closest to ADEP is first
    ''' </summary>
    Private Function SortDepPointsByDist(depPointList As List(Of AutorouteDeparturePoint)) _
    As List(Of AutorouteDeparturePoint)
        Try
            'Sort so that the point closest to ADEP is FIRST in the list
            Dim newList As New List(Of AutorouteDeparturePoint)
            For Each pointItem As AutorouteDeparturePoint In depPointList
                Dim foundMatch As Boolean = False
                Dim pointPos As clsPosition = pointItem.Position
                Dim pointTotalDistance As Double =
                        AutorouteStartData.ADEP.Position.GCDistanceTo(pointPos) +
                        pointPos.GCDistanceTo(AutorouteStartData.EndPosition)
                For newCount As Integer = 0 To newList.Count - 1
                    Dim newListPointTotalDistance As Double
                    Dim newListPointItem As AutorouteDeparturePoint = newList(newCount)
                    Dim newListPointPos As clsPosition = newListPointItem.Position
                    newListPointTotalDistance =
                        AutorouteStartData.ADEP.Position.GCDistanceTo(newListPointPos) +
                        newListPointPos.GCDistanceTo(AutorouteStartData.EndPosition)
                    ' A point moves ahead of an existing one only when it is better on both
                    ' measures: the total ADEP-point-EndPosition distance and the plain distance
                    ' from ADEP. Otherwise the scan goes on, and the point may end up appended.
                    ' With A (total 500, 50 from ADEP) already listed, B (total 400, 80 from ADEP)
                    ' lands after A. The order depends on the input order.
                    If pointTotalDistance < newListPointTotalDistance AndAlso
                       AutorouteStartData.ADEP.Position.GCDistanceTo(pointPos) <
                       AutorouteStartData.ADEP.Position.GCDistanceTo(newListPointPos) Then
                        newList.Insert(newCount, pointItem)
                        foundMatch = True
                        Exit For
                    End If
                Next
                If foundMatch = False Then newList.Add(pointItem)
            Next
            Return newList
        Catch ex As Exception
            Throw New Exception("SortDepPointsByTotalDist", ex)
        End Try
    End Function

#End Region

#End Region

End Class
