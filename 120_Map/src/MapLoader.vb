Imports SelnoTix.Domain.ASInterfaces.EntityInterfaces
Imports SelnoTix.Domain.ASNAV
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.Legacy.MapItems

''' <summary>
''' Works out NAT track use for one departure and destination pair and fills the lists passed in.
''' Its results are the LoadNAT and LoadOppositeNAT flags in PPSData.FastroutingData.StartData,
''' which are shared and rewritten by several methods here.
''' </summary>
Public Class NatTrackLoader
    Property NAVDataHelperInstance As NavigationDataHelper
    Property NATOppositeSRSList As List(Of clsMapItem)
    Property NATSRSList As List(Of clsSRSData)
    Property NATEndTimeEastBound As Date
    Property NATStartTimeEastBound As Date
    Property NATOppositeList As List(Of clsNATData)
    Property NATList As List(Of clsNATData)
    Property SRSList As List(Of clsSRSData)
    Property NATEndTimeWestBound As Date
    Property NATStartTimeWestBound As Date
    Property DestinationAirport As clsAPT
    Property DepartureAirport As clsAPT


    ''' <summary>
    ''' The ByRef parameters are only copied into properties. When LoadNAT later assigns new lists
    ''' to NATList and NATOppositeList, the caller's variables keep the old ones. Items added to
    ''' NATSRSList, NATOppositeSRSList and SRSList do reach the caller, because these stay the same
    ''' objects.
    ''' </summary>
    Sub New(DepartureAirport As clsAPT, DestinationAirport As clsAPT, NAVDataSet As INAVDataSet, ByRef NATList As List(Of clsNATData), ByRef NATOppositeList As List(Of clsNATData), ByRef NATSRSList As List(Of clsSRSData), ByRef NATOppositeSRSList As List(Of clsMapItem), ByRef SRSList As List(Of clsSRSData))
        Me.DepartureAirport = DepartureAirport
        Me.DestinationAirport = DestinationAirport
        Me.NATList = NATList
        Me.NATOppositeList = NATOppositeList
        Me.NATSRSList = NATSRSList
        Me.NATOppositeSRSList = NATOppositeSRSList
        Me.SRSList = SRSList

        Me.NAVDataHelperInstance = NavigationDataHelper.Instance(NAVDataSet)

    End Sub

    Public Sub LoadNAT()
        Dim natFile As New PPSData.clsNATFile
        Dim natOpFile As New PPSData.clsNATFile
        Dim LoadProcess As New MapProcess

        Try
            ' Sets LoadNAT from flight level and direction first, so the test below already
            ' reflects them. ShowNATTracks still lets loading go ahead when LoadNAT was cleared.
            SetUseNatTracks()


            If PPSData.FastroutingData.StartData.LoadNAT = True Or PPSData.FastroutingData.StartData.ShowNATTracks = True Then
                LoadProcess.Start("Loading NAT data")

                'NAT west to east
                'First the westbound tracks. so NAT file TracKE should be loaded
                If CheckNATWestbound() Then


                    ' This block covers departures east of 30W with destinations west of it.
                    ' TRACKE gives the current tracks and the westbound window, and TRACKC gives
                    ' the opposite tracks and the eastbound window.
                    NATList = natFile.Load("TRACKE.PPS")
                    NATStartTimeWestBound = natFile.ValidFrom
                    NATEndTimeWestBound = natFile.ValidTo


                    'now load the opposite tracks. so NAT file trackC should be loaded
                    NATOppositeList = natOpFile.Load("TRACKC.PPS")
                    NATStartTimeEastBound = natOpFile.ValidFrom
                    NATEndTimeEastBound = natOpFile.ValidTo

                    'Check if the track is active based in the time of crossing of the GC at 30W
                    CheckNATTrackActive()

                    If PPSData.FastroutingData.StartData.LoadNAT = True Then
                        NATSRSList = ProcessNAT()
                    End If
                    If PPSData.FastroutingData.StartData.LoadOppositeNAT = True Then
                        NATOppositeSRSList = ProcessOppositeNAT()
                    End If
                End If

                'NAT east to west
                'First the eastbound tracks. so NAT file trackC should be loaded
                If CheckNATEastbound() Then


                    ' Mirror of the block above for departures west of 30W. The file roles swap,
                    ' but each file still fills its own direction's window.
                    NATList = natFile.Load("TRACKC.PPS")
                    NATStartTimeEastBound = natFile.ValidFrom
                    NATEndTimeEastBound = natFile.ValidTo


                    'now load the opposite tracks. so NAT file trackE should be loaded
                    NATOppositeList = natOpFile.Load("TRACKE.PPS")
                    NATStartTimeWestBound = natOpFile.ValidFrom
                    NATEndTimeWestBound = natOpFile.ValidTo


                    'Check if the track is active based in the time of crossing of the GC at 30W
                    CheckNATTrackActive()

                    If PPSData.FastroutingData.StartData.LoadNAT = True Then
                        NATSRSList = ProcessNAT()
                    End If
                    If PPSData.FastroutingData.StartData.LoadOppositeNAT = True Then
                        NATOppositeSRSList = ProcessOppositeNAT()
                    End If
                End If

                ' Runs even when neither direction applied, adding whatever NATSRSList already
                ' holds, so NATSRSList must not be Nothing here. ProcessNAT appends to that same
                ' list, so a repeated call adds earlier entries to SRSList again.
                SRSList.AddRange(NATSRSList)

                LoadProcess.Stop("NAT data loaded.")
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Compares the crossing time with the windows loaded in LoadNAT. Calling it before both files
    ''' are loaded would compare against dates left from an earlier load.
    ''' </summary>
    Private Sub CheckNATTrackActive()
        Dim NATCrossingTime30West As Date

        Try

            'if there is no departure point or destination point, all fix and nav items outside the screen will be loaded as well and there are many problems with it, therefore the NAT track is turned off

            'first, check if the route has to be flown during the actual NAT track time. This depends on the date/time of crossing between the departure point and destination point at 30W
            'to determine the date and time of crossing, only the STD (STD unknow then take 12 o'clock of the actual day) and speed is used
            NATCrossingTime30West = GetTimeGCCrossing30West()

            ' Comparing a Date with Nothing compares it with Date.MinValue, so this holds only for
            ' a real crossing time. Otherwise both flags stay as SetUseNatTracks left them.
            If NATCrossingTime30West > Nothing Then
                'das heisst es gibt einen Crossing mit 30W, und dass ist fast immer der Fall, wenn die Strecke westabound transatlantisch ist (einer auf der Nordhemisphere
                'und einer auf der suedhemisphere)
                If CheckNATWestbound() Then
                    ' Both window bounds are inclusive, so a crossing equal to ValidFrom or
                    ' ValidTo keeps the tracks. LoadNAT can only be cleared here, while
                    ' LoadOppositeNAT is set either way and overrides any earlier value.
                    If NATCrossingTime30West < NATStartTimeWestBound OrElse NATCrossingTime30West > NATEndTimeWestBound Then
                        'kein track active - west bound - keine Tracks laden ausser PPS
                        PPSData.FastroutingData.StartData.LoadNAT = False
                    End If

                    If NATCrossingTime30West < NATStartTimeEastBound OrElse NATCrossingTime30West > NATEndTimeEastBound Then
                        'kein track active - east bound - keine Tracks laden ausser PPS
                        PPSData.FastroutingData.StartData.LoadOppositeNAT = False
                    Else
                        PPSData.FastroutingData.StartData.LoadOppositeNAT = True
                    End If

                Else
                    'check if track is active - east bound

                    If NATCrossingTime30West < NATStartTimeEastBound OrElse NATCrossingTime30West > NATEndTimeEastBound Then
                        'kein track active - east bound - keine Tracks laden ausser PPS
                        PPSData.FastroutingData.StartData.LoadNAT = False
                    End If

                    If NATCrossingTime30West < NATStartTimeWestBound OrElse NATCrossingTime30West > NATEndTimeWestBound Then
                        'kein track active - west bound - keine Tracks laden ausser PPS
                        PPSData.FastroutingData.StartData.LoadOppositeNAT = False
                    Else
                        PPSData.FastroutingData.StartData.LoadOppositeNAT = True
                    End If
                End If

            End If

            'wenn LoadNAT = False und LoadOpposite = True, das hat es keinen Sinn das Opposite NAT Track zu laden, da alle Anschlussstellen auf dem Track illegal sind und laengeres Streckenstueck von LoadAllSRS (die nicht ueberprueft werden)
            'wo auch nicht viele Verbindungen geben wuerden. Die Anschlusstellen wuerden dann bei allen Fixen und Navaids angezeigt
            If PPSData.FastroutingData.StartData.ShowNATTracks = True Then
                PPSData.FastroutingData.StartData.LoadNAT = True
                PPSData.FastroutingData.StartData.LoadOppositeNAT = True
            End If

        Catch ex As Exception
            ' Only the text of the original exception is kept, so callers get no InnerException.
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    Function GetTimeGCCrossing30West() As Date

        'By performing the search with the accuracy of one minute and considering the heading of the Greatcircle between departure point and destinationpoint.
        'until the accuracy is very high

        'This function is mainly to determine, if a route will cross the NAT road during the valid time of the crossing of GC of departure and destination point


        'If the flight time is greater than 7200 minutes or 120 hours the seach process takes incredibly long (with the current algorithm - better to be determined directly or refine the algorithm (but GC is usually a straight line)
        Dim GCCrossingPos30West As clsPosition

        Try
            'Fehler - wenn take off point east of 30 West - Warum ein Try-Catch um jede einzelne Prozedur ?
            GCCrossingPos30West = GetPositionGCCrossing30West()

            ' GCTimeToPos is used as minutes flown at the planned speed. For example, an STD of
            ' 10:00 and a result of 150 give a crossing at 12:30.
            GetTimeGCCrossing30West = PPSData.FastroutingData.StartData.STDDate.AddMinutes(DepartureAirport.Position.GCTimeToPos(GCCrossingPos30West, PPSData.FastroutingData.StartData.Speed))

        Catch ex As Exception
            Throw New Exception("AutorouteClasses - AutorouteShared", ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when either airport is missing, when the tests below find no crossing, or
    ''' when the sampling misses it.
    ''' </summary>
    Private Function GetPositionGCCrossing30West() As clsPosition
        'Number of intermediate steps along the GC
        Const ResolutionMinutes As Integer = 300
        Dim IntermediatePoint As clsPosition
        Dim IntermediatePointBefore As clsPosition
        Dim ptCount As Integer

        Try

            If Not DepartureAirport Is Nothing AndAlso Not DestinationAirport Is Nothing Then
                ' The westbound case needs both ends north of the equator, but the eastbound case
                ' tests longitude only. An airport at exactly -30 fits neither case.
                If (DepartureAirport.Position.Latitude > 0 And DestinationAirport.Position.Latitude > 0 And DepartureAirport.Position.Longitude > -30 And DestinationAirport.Position.Longitude < -30) _
                    OrElse (DepartureAirport.Position.Longitude < -30 And DestinationAirport.Position.Longitude > -30) Then

                    DepartureAirport.Position.CourseTo(DestinationAirport.Position)

                    IntermediatePointBefore = DepartureAirport.Position

                    ' The path is sampled at 299 interior points and the first sample past 30W is
                    ' used, so the latitude is that sample's and not interpolated. It can be off
                    ' by up to one step. The stretch from the last sample to the destination is
                    ' never tested, and a crossing there leaves the result Nothing.
                    For ptCount = 1 To ResolutionMinutes - 1
                        IntermediatePoint = DepartureAirport.Position.FindIntermediateGCPosition(DestinationAirport.Position, ptCount, ResolutionMinutes)
                        ' Both tests are strict. A sample exactly on -30 matches neither and
                        ' becomes the new previous point, after which no later pair can match, so
                        ' such a path returns Nothing.
                        If IntermediatePointBefore.Longitude < -30 AndAlso IntermediatePoint.Longitude > -30 Then
                            GetPositionGCCrossing30West = New clsPosition(IntermediatePoint.Latitude, -30)
                            Exit For
                        ElseIf IntermediatePointBefore.Longitude > -30 AndAlso IntermediatePoint.Longitude < -30 Then

                            GetPositionGCCrossing30West = New clsPosition(IntermediatePoint.Latitude, -30)
                            Exit For
                        Else
                            IntermediatePointBefore = IntermediatePoint
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            Throw New Exception("AutorouteClasses - AutorouteShared", ex)
        End Try
    End Function

    Private Sub SetUseNatTracks()
        Try
            'check if NAT to be used instead of westerly  or new routing
            If PPSData.FastroutingData.StartData.FlightLevel < 285 OrElse PPSData.FastroutingData.StartData.FlightLevel > 420 Then
                PPSData.FastroutingData.StartData.LoadNAT = False
                PPSData.FastroutingData.StartData.LoadOppositeNAT = False
                'deactivate menuitems and button in toolstrip

                clsMap.FLOutOfRangeNAT = True
            Else
                clsMap.FLOutOfRangeNAT = False
                ' With a missing airport or position the flags keep their current values. Only a
                ' known pair that fits neither direction clears them.
                If Not DepartureAirport Is Nothing AndAlso Not DestinationAirport Is Nothing AndAlso Not DepartureAirport.Position Is Nothing AndAlso Not DestinationAirport.Position Is Nothing Then
                    ' A match sets LoadNAT only. LoadOppositeNAT keeps its value until
                    ' CheckNATTrackActive decides it.
                    If CheckNATWestbound() Then
                        'check west to east bound
                        PPSData.FastroutingData.StartData.LoadNAT = True

                    ElseIf CheckNATEastbound() Then
                        'check east to west bound
                        PPSData.FastroutingData.StartData.LoadNAT = True
                    Else
                        'Neither in active window of westbound  nor eastbound track -> don't load NAT Tracks
                        PPSData.FastroutingData.StartData.LoadNAT = False
                        PPSData.FastroutingData.StartData.LoadOppositeNAT = False
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False rather than throwing when an airport or its position is missing.
    ''' </summary>
    Function CheckNATWestbound() As Boolean
        'This function is administrative: when the NAT track is contained in the database, the Starting Point and End Point will be checked
        'If e.g. Start is in US, and Track TRE will be taken, then the Track-Fixes will not be imported on any database

        Dim bNATTrackWestBound As Boolean = False
        Dim inNorth As Boolean = False

        Dim departureLat As Single
        Dim departureLon As Single

        Dim destinationLat As Single
        Dim destinationLon As Single


        Try
            If Not DepartureAirport Is Nothing AndAlso Not DepartureAirport.Position Is Nothing AndAlso Not DestinationAirport Is Nothing AndAlso Not DestinationAirport.Position Is Nothing Then
                departureLat = DepartureAirport.Position.Latitude
                departureLon = DepartureAirport.Position.Longitude

                destinationLat = DestinationAirport.Position.Latitude
                destinationLon = DestinationAirport.Position.Longitude

                'first check in northern hemisphere
                If departureLat > 0 And destinationLat > 0 Then
                    'bothends are in northern hemisphere (+)
                    'check gueltigkeit fuer track wurde schon vorher durchgefuehrt,
                    'der track chngt nicht mehr dazwischen (waere physisch sowieso unmoeglich)
                    'evtlt. eine check_tracklegality stimmung NAT Track tracke hinzugefuegt werden
                    'keine zeit dafuer es soll erst einmal funktionieren- dann natuerlich nur untergrenzflachflugstrecken zulassen stimmung westerlies

                    'this check however is important, to avoid Fixes and navAids (usually used for local flights) are excluded by the Database load - especially for entering remarks
                    'start or end point must lie at 30 degrees north or more

                    If Not (departureLat < 30) Or Not (destinationLat < 30) Then
                        inNorth = True
                    End If

                    If inNorth Then
                        'also only westbound tracks
                        'westbound track
                        If departureLon > -30 AndAlso destinationLon < -30 Then
                            'NAT track in westbound great circle between start and end point
                            'NAT track must be added instead of westerlies/New Tracks - when later westerly parralel tracks and other east to west rotues will be inserted in navaiodsdatabase - they must exclude the NAT Tracks
                            'must be where? in addtodatabase instead of tracks the NAT route is loaded

                            bNATTrackWestBound = True
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Throw New Exception("clsAutoRoute - CheckNATWestbound", ex)
        End Try

        Return bNATTrackWestBound
    End Function

    Function CheckNATEastbound() As Boolean
        'This function is administrative: when the NAT track is contained in the database, the Starting Point and End Point will be checked
        'If e.g. Start is in US, and Track TRE will be taken, then the Track-Fixes will not be imported on any database

        Dim bNATTrackEastBound As Boolean = False
        Dim inNorth As Boolean = False

        Dim departureLat As Single
        Dim departureLon As Single

        Dim destinationLat As Single
        Dim destinationLon As Single


        Try
            If Not DepartureAirport Is Nothing AndAlso Not DepartureAirport.Position Is Nothing AndAlso Not DestinationAirport Is Nothing AndAlso Not DestinationAirport.Position Is Nothing Then
                departureLat = DepartureAirport.Position.Latitude
                departureLon = DepartureAirport.Position.Longitude

                destinationLat = DestinationAirport.Position.Latitude
                destinationLon = DestinationAirport.Position.Longitude

                'first check in northern hemisphere
                If departureLat > 0 And destinationLat > 0 Then
                    'both in northern hemisphere

                    'check gueltigkeit fuer track wurde schon vorher durchgefuehrt,
                    'der track chngt nicht mehr dazwischen (waere physisch sowieso unmoeglich)
                    'evtlt. eine check_tracklegality stimmung NAT Track tracke hinzugefuegt werden
                    'keine zeit dafuer es soll erst einmal funktionieren- dann natuerlich nur untergrenzflachflugstrecken zulassen stimmung westerlies

                    'this check however is important, to avoid Fixes and navAids (usually used for local flights) are excluded by the Database load - especially for entering remarks
                    'start or end point must lie at 30 degrees north or more

                    If Not (departureLat < 30) Or Not (destinationLat < 30) Then
                        inNorth = True
                    End If


                    If inNorth Then
                        'also only eastbound tracks
                        'eastbound track
                        If departureLon < -30 AndAlso destinationLon > -30 Then
                            'NAT track in eastbound great circle between start and end point
                            'NAT track must be added instead of westerlies/New Tracks - when later westerly parralel tracks and other east to west rotues will be inserted in navaiodsdatabase - they must exclude the NAT Tracks
                            'must be where? in addtodatabase instead of tracks the NAT route is loaded
                            bNATTrackEastBound = True
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Throw New Exception("clsAutoRoute - CheckNATEastbound", ex)
        End Try

        Return bNATTrackEastBound
    End Function

    Function ProcessNAT() As List(Of clsSRSData)

        NAVDataHelperInstance.ProcessNAT(DepartureAirport, DestinationAirport, NATList, PPSData.FastroutingData.StartData.FlightLevel,
                                         PPSData.FastroutingData.StartData.LoadTacanRoutes, PPSData.FastroutingData.StartData.OrigBLPos, PPSData.FastroutingData.StartData.OrigTRPos)
        ' NAVDataHelper.ProcessNAT is called on the whole list first. Tracks for which
        ' GetSRSFromNAT gives Nothing are skipped, and the results are appended to NATSRSList,
        ' which is also the list returned.
        For Each NATData As clsNATData In NATList
            Dim SRSFromNAT As clsSRSData = NAVDataHelperInstance.GetSRSFromNAT(NATData, PPSData.FastroutingData.StartData.FlightLevel, PPSData.FastroutingData.StartData.LoadTacanRoutes)
            If Not SRSFromNAT Is Nothing Then
                NATSRSList.Add(SRSFromNAT)
            End If
        Next

        Return NATSRSList
    End Function

    Function ProcessOppositeNAT() As List(Of clsMapItem)

        NAVDataHelperInstance.ProcessNAT(DepartureAirport, DestinationAirport, NATOppositeList, PPSData.FastroutingData.StartData.FlightLevel,
                                         PPSData.FastroutingData.StartData.LoadTacanRoutes, PPSData.FastroutingData.StartData.OrigBLPos, PPSData.FastroutingData.StartData.OrigTRPos)
        ' Same pattern for the opposite tracks, but the results are map items appended to
        ' NATOppositeSRSList and that same list is returned.
        For Each NATOppositeData As clsNATData In NATOppositeList

            Dim SRSMapItemFromNAT As clsMapItem = NAVDataHelperInstance.GetSRSMapItemFromNAT(NATOppositeData, PPSData.FastroutingData.StartData.FlightLevel, PPSData.FastroutingData.StartData.LoadTacanRoutes)

            If Not SRSMapItemFromNAT Is Nothing Then
                NATOppositeSRSList.Add(SRSMapItemFromNAT)
            End If
        Next

        Return NATOppositeSRSList
    End Function

End Class

''' <summary>
''' Hands passenger-information entries of one data set to whoever handles DrawPaxInfo_Event.
''' </summary>
Public Class PaxInfoDataLoader
    Protected NAVCycle As INAVDataSet

    ''' <summary>
    ''' Protected, so outside code obtains loaders through Instance.
    ''' </summary>
    Protected Sub New(ByVal NAVCycle As INAVDataSet)
        Me.NAVCycle = NAVCycle
    End Sub

    ''' <summary>
    ''' Holds one loader per data set. Instance creates it on the first request and returns the same
    ''' object afterwards, and a Nothing key makes the Dictionary throw.
    ''' </summary>
    Private Shared m_Instances As New Dictionary(Of INAVDataSet, PaxInfoDataLoader)

    Shared Function Instance(ByVal NAVCycle As INAVDataSet) As PaxInfoDataLoader
        If Not m_Instances.ContainsKey(NAVCycle) Then
            m_Instances.Add(NAVCycle, New PaxInfoDataLoader(NAVCycle))
        End If
        Return m_Instances(NAVCycle)
    End Function

    Event FastRouting_Action_Event(ByVal Action As String)
    Event DrawPaxInfo_Event(ByVal PaxInfo As clsPaxInfo)

    ''' <summary>
    ''' Raises DrawPaxInfo_Event once per entry, in list order. Each handler finishes before the
    ''' next entry, and an exception in a handler stops the loop and is rethrown wrapped.
    ''' </summary>
    Public Sub DoDrawPAXInfoFromSQL()

        Try
            Dim AllPaxInfoData As List(Of clsPaxInfo)
            Dim PaxInfoBT177 As clsPaxInfo
            AllPaxInfoData = NavigationDataHelper.Instance(NAVCycle).GetPaxInfoData

            For Each PaxInfoBT177 In AllPaxInfoData
                RaiseEvent DrawPaxInfo_Event(PaxInfoBT177)
            Next

        Catch ex As Exception
            Throw New Exception("Map - clsMAP", ex)
        End Try

    End Sub

End Class

''' <summary>
''' Every layer switch reads or writes CurrentView directly, so CurrentView must be set before any
''' of them is used. Assigning another view changes all their values at once, while
''' ShowRouteWaypoints keeps its own value across views.
''' </summary>
Public Class ViewHandler

    'Holds the current view
    Public Shared Property CurrentView As PPSData.clsView

    'Set and Get functions
    Public Shared Property DrawChart As Boolean
        Get
            Return ViewHandler.CurrentView.DrawChart
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawChart = value
        End Set
    End Property

    Public Shared Property DrawChartLine As Boolean
        Get
            Return ViewHandler.CurrentView.DrawChartLine
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawChartLine = value
        End Set
    End Property

    Public Shared Property DrawFIR As Boolean
        Get
            Return ViewHandler.CurrentView.DrawFIR
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawFIR = value
        End Set
    End Property

    Public Shared Property DrawRestrAreas As Boolean
        Get
            Return ViewHandler.CurrentView.DrawRestrAreas
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawRestrAreas = value
        End Set
    End Property

    Public Shared Property DrawRestrAreaTypes As String
        Get
            Return ViewHandler.CurrentView.DrawRestrAreaTypes
        End Get
        Set(value As String)
            ViewHandler.CurrentView.DrawRestrAreaTypes = value
        End Set
    End Property

    Public Shared Property DrawVulcAshAreas As Boolean
        Get
            Return ViewHandler.CurrentView.DrawVulcAshAreas
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawVulcAshAreas = value
        End Set
    End Property

    Public Shared Property DrawAPT As Boolean
        Get
            Return ViewHandler.CurrentView.DrawAPT
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawAPT = value
        End Set
    End Property

    Public Shared Property DrawAirway As Boolean
        Get
            Return ViewHandler.CurrentView.DrawAirway
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawAirway = value
        End Set
    End Property

    Public Shared Property DrawConnectingAirway As Boolean
        Get
            Return ViewHandler.CurrentView.DrawConnectingAirway
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawConnectingAirway = value
        End Set
    End Property

    Public Shared Property DrawAWYFix As Boolean
        Get
            Return ViewHandler.CurrentView.DrawAWYFix
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawAWYFix = value
        End Set
    End Property

    Public Shared Property DrawUDWP As Boolean
        Get
            Return ViewHandler.CurrentView.DrawUDWP
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawUDWP = value
        End Set
    End Property

    Public Shared Property DrawNDB As Boolean
        Get
            Return ViewHandler.CurrentView.DrawNDB
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawNDB = value
        End Set
    End Property

    Public Shared Property DrawTerminalNDB As Boolean
        Get
            Return ViewHandler.CurrentView.DrawTerminalNDB
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawTerminalNDB = value
        End Set
    End Property

    Public Shared Property DrawVOR As Boolean
        Get
            Return ViewHandler.CurrentView.DrawVOR
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawVOR = value
        End Set
    End Property

    Public Shared Property DrawTerminalVOR As Boolean
        Get
            Return ViewHandler.CurrentView.DrawTerminalVOR
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawTerminalVOR = value
        End Set
    End Property

    Public Shared Property DrawMNPS As Boolean
        Get
            Return ViewHandler.CurrentView.DrawMNPS
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawMNPS = value
        End Set
    End Property

    Public Shared Property DrawTACAN As Boolean
        Get
            Return ViewHandler.CurrentView.DrawTACAN
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawTACAN = value
        End Set
    End Property

    Public Shared Property DrawRVSM As Boolean
        Get
            Return ViewHandler.CurrentView.DrawRVSM
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawRVSM = value
        End Set
    End Property

    Public Shared Property DrawSRS As Boolean
        Get
            Return ViewHandler.CurrentView.DrawSRS
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawSRS = value
        End Set
    End Property

    Public Shared Property DrawCDR As Boolean
        Get
            Return ViewHandler.CurrentView.DrawCDR
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawCDR = value
        End Set
    End Property

    Public Shared Property LoadGRIDMora As Boolean
        Get
            Return ViewHandler.CurrentView.LoadGRIDMora
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.LoadGRIDMora = value
        End Set
    End Property

    Public Shared Property DrawConnectingSRS As Boolean
        Get
            Return ViewHandler.CurrentView.DrawConnectingSRS
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawConnectingSRS = value
        End Set
    End Property

    Public Shared Property DrawDepPoints As Boolean
        Get
            Return ViewHandler.CurrentView.DrawDepPoints
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawDepPoints = value
        End Set
    End Property

    Public Shared Property DrawArrPoints As Boolean
        Get
            Return ViewHandler.CurrentView.DrawArrPoints
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawArrPoints = value
        End Set
    End Property

    Public Shared Property DrawGreatcircle As Boolean
        Get
            Return ViewHandler.CurrentView.DrawGreatCircle
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawGreatCircle = value
        End Set
    End Property

    Public Shared Property DrawRouteLine As Boolean
        Get
            Return ViewHandler.CurrentView.DrawRouteLine
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawRouteLine = value
        End Set
    End Property

    Public Shared Property DrawEropsCircles As Boolean
        Get
            Return ViewHandler.CurrentView.DrawEropsCircles
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawEropsCircles = value
        End Set
    End Property

    Public Shared Property DrawErops60 As Boolean
        Get
            Return ViewHandler.CurrentView.DrawErops60
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawErops60 = value
        End Set
    End Property

    Public Shared Property DrawErops120 As Boolean
        Get
            Return ViewHandler.CurrentView.DrawErops120
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawErops120 = value
        End Set
    End Property

    Public Shared Property DrawEtops0 As Boolean
        Get
            Return ViewHandler.CurrentView.DrawEtops0
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawEtops0 = value
        End Set
    End Property

    Public Shared Property DrawEtops1 As Boolean
        Get
            Return ViewHandler.CurrentView.DrawEtops1
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawEtops1 = value
        End Set
    End Property

    Public Shared Property DrawEtops2 As Boolean
        Get
            Return ViewHandler.CurrentView.DrawEtops2
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawEtops2 = value
        End Set
    End Property

    Public Shared Property DrawRouteLabels As Boolean
        Get
            Return ViewHandler.CurrentView.DrawRouteLabels
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawRouteLabels = value
        End Set
    End Property

    Public Shared Property DrawPAXInfo As Boolean
        Get
            Return ViewHandler.CurrentView.DrawPAXInfo
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawPAXInfo = value
        End Set
    End Property

    Public Shared Property DrawWind As Boolean
        Get
            Return ViewHandler.CurrentView.DrawWind
        End Get
        Set(value As Boolean)
            ViewHandler.CurrentView.DrawWind = value
        End Set
    End Property

    'DrawRouteWaypoints controls if the waypoints on the line are drawn (not SRS)
    'This will be applied once and hold for the entire application (not only for a view)
    Public Shared Property ShowRouteWaypoints As Boolean = True

    'Now this is the old views stuff.. everything is just linked to CurrentView.. but produces a lot of loc..
    Public Shared Property Views As Hashtable

End Class

'Label placings
Public Enum LabelPos
    ''' <summary>
    ''' Center is 0 and the others run clockwise from Top through TopLeft at 8.
    ''' </summary>
    Center = 0
    Top = 1
    TopRight = 2
    Right = 3
    BottomRight = 4
    Bottom = 5
    BottomLeft = 6
    Left = 7
    TopLeft = 8
End Enum

Public Enum MapDirection
    ''' <summary>
    ''' Starts at 1, so the default value 0 of a MapDirection variable is no named member.
    ''' </summary>
    Up = 1
    Right = 2
    Down = 3
    Left = 4
End Enum
