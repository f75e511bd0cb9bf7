' Holds the input and working state for one autoroute run. This covers the departure and
' destination airports, speed, calculation method, track switches and time windows, and limits. It
' also holds via and avoid points, route-graph tables, and the loaded SRS, NAT, AUSOTS, PACOTS,
' SID/STAR closure and UDWP data. The derived class keeps a map bounding box in step with
' whichever pair of positions was supplied last. The constructor seeds that box from the ADEP and
' DEST positions, and the EndPosition and corner setters rebuild it once both positions of their
' pair exist. Most data lists are created lazily on first read, and the base class picks a
' distance calculator from CalcMethod.
Imports SelnoTix.Legacy
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.Utility.ASGeometry
Imports SelnoTix.Utility.ASGeometry.Coordinates
Imports SelnoTix.Utility.ASGeometry.Primitives

''' <summary>
''' Every public field and property is freely writable, so autoroute steps fill and read this object
''' in turn. The only ordering rules enforced here are those of the bounding-box setters.
''' </summary>
Public Class clsAutorouteStartData
    Inherits clsAutorouteStartDataBaseClass

    Public CurrentDir As String
    Public Debug As Boolean = False

    Public AutoRouteSegments As New Dictionary(Of String, clsAutoRouteSegment)
    Public LowerAutoRouteSegments As New Dictionary(Of String, clsAutoRouteSegment)
    Public FromItemList As New List(Of AutorouteDeparturePoint)
    Public Property DepartureItemId As Integer
    ''' <summary>
    ''' Setting this alone never rebuilds MapBoundingBox. It must already hold a value when
    ''' EndPosition is assigned, because the EndPosition setter pairs the two.
    ''' </summary>
    Public Property DepartureItemPosition As clsPosition

    Private m_EndPosition As Navigation.clsPosition
    ''' <summary>
    ''' Assigning rebuilds MapBoundingBox from DepartureItemPosition to the new value, but only when
    ''' both are non-Nothing. Assigning Nothing, or assigning before DepartureItemPosition is set,
    ''' leaves the previous box in place.
    ''' </summary>
    Public Property EndPosition As clsPosition
        Get
            Return m_EndPosition
        End Get
        Set(value As clsPosition)
            m_EndPosition = value
            InitializeBoundingBox(DepartureItemPosition, EndPosition)
        End Set
    End Property

    ''' <summary>
    ''' Converts both positions to ASSphereCoord2D by latitude and longitude and delegates. If
    ''' either position is Nothing the call does nothing, so the current box survives.
    ''' </summary>
    Private Sub InitializeBoundingBox(position1 As clsPosition, position2 As clsPosition)
        If position1 IsNot Nothing AndAlso position2 IsNot Nothing Then
            InitializeBoundingBox(New ASSphereCoord2D(position1.Latitude, position1.Longitude), New ASSphereCoord2D(position2.Latitude, position2.Longitude))
        End If
    End Sub

    ''' <summary>
    ''' Mixed overload: converts only the position and delegates, with the same rule that a Nothing
    ''' argument leaves the box untouched.
    ''' </summary>
    Private Sub InitializeBoundingBox(coordinate As ICoordinate, position As clsPosition)
        If coordinate IsNot Nothing AndAlso position IsNot Nothing Then
            InitializeBoundingBox(coordinate, New ASSphereCoord2D(position.Latitude, position.Longitude))
        End If
    End Sub

    ''' <summary>
    ''' The only place MapBoundingBox is replaced. Each call builds a new ASBoundingBox from the two
    ''' coordinates in the given order, so the box reflects just the most recent pair.
    ''' </summary>
    Private Sub InitializeBoundingBox(coordinate1 As ICoordinate, coordinate2 As ICoordinate)
        If coordinate1 IsNot Nothing AndAlso coordinate2 IsNot Nothing Then
            Me.MapBoundingBox = New ASBoundingBox(coordinate1, coordinate2)
        End If
    End Sub

    Private m_MapBoundingBox As ASBoundingBox
    ''' <summary>
    ''' Settable only through InitializeBoundingBox, so it stays Nothing until the constructor or a
    ''' position setter has supplied a complete pair.
    ''' </summary>
    Public Property MapBoundingBox As ASBoundingBox
        Get
            Return m_MapBoundingBox
        End Get
        Private Set(value As ASBoundingBox)
            m_MapBoundingBox = value
        End Set
    End Property

    Private m_BottomLeftPosition As Navigation.clsPosition
    ''' <summary>
    ''' Either corner setter rebuilds the box once both corners exist, so the second of the two
    ''' assignments is the one that takes effect. For example, setting BottomLeftPosition and then
    ''' TopRightPosition builds the box on the TopRightPosition assignment. These setters and
    ''' EndPosition overwrite each other's box, and the latest one wins.
    ''' </summary>
    Public Property BottomLeftPosition As clsPosition
        Get
            Return m_BottomLeftPosition
        End Get
        Set(value As clsPosition)
            m_BottomLeftPosition = value
            InitializeBoundingBox(BottomLeftPosition, TopRightPosition)
        End Set
    End Property

    Private m_TopRightPosition As Navigation.clsPosition
    Public Property TopRightPosition As clsPosition
        Get
            Return m_TopRightPosition
        End Get
        Set(value As clsPosition)
            m_TopRightPosition = value
            InitializeBoundingBox(BottomLeftPosition, TopRightPosition)
        End Set
    End Property

    ''' <summary>
    ''' ArrPointsExists caches the count of this dictionary on its first read.
    ''' </summary>
    Public ArrPoints As New Dictionary(Of String, Navigation.clsPosition)
    Public EndPointID As String
    Public ViaItem As SelnoTix.NavigationDatabase.Interfaces.IPoint
    Public CurrentLimitSetting As AutorouteLimitSetting 'This setting should be changed doing the process and not be used outside the class and is meant different to the normal LimitSetting
    '------------------
    Public EdgeGroups As New List(Of String)
    Public EdgeGroupRelation As New Dictionary(Of Integer, Integer)
    Public EdgeNames As New Dictionary(Of String, Integer)
    Public EdgeFromNodes As New List(Of Integer)
    Public EdgeToNodes As New List(Of Integer)
    Public EdgeCost As New List(Of Double)
    Public EdgeTypes As New List(Of EdgeType)
    Public NodeNames As New List(Of String)
    Public NodeTypes As New List(Of NodeType)

    Public RouteOptFilename As String
    Public RouteOptResultCode As String
    Public RouteOptResult As String

    Public ShouldUseIntersectsAvoidFIRMethod As Boolean = True
    '------------------
    'Caching Variables:
    Private m_ArrPoints_Count As Integer = -1

    Public ReadOnly Property ArrPointsExists As Boolean
        Get
            ' The count is captured only once, so entries added to or removed from ArrPoints
            ' afterwards do not change the answer. For example, a first read with an empty
            ' dictionary fixes the result at False even if points arrive later.
            If m_ArrPoints_Count = -1 Then m_ArrPoints_Count = ArrPoints.Count
            Return m_ArrPoints_Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Returns the four corners of the latitude/longitude rectangle spanned by the two positions.
    ''' For example, start (10, 20) and end (30, 40) give (10,20), (10,40), (30,20), (30,40). The
    ''' middle two entries are opposite corners, so walking the list in order does not trace the
    ''' perimeter. Both arguments must be non-Nothing.
    ''' </summary>
    Private Function GetPosList(ByVal StartPos As clsPosition, ByVal EndPos As clsPosition) As List(Of clsPosition)
        Return New List(Of clsPosition) From {
            New clsPosition(StartPos.Latitude, StartPos.Longitude),
            New clsPosition(StartPos.Latitude, EndPos.Longitude),
            New clsPosition(EndPos.Latitude, StartPos.Longitude),
            New clsPosition(EndPos.Latitude, EndPos.Longitude)}
    End Function

    ''' <summary>
    ''' Gives the same corner order as the clsPosition overload, for an end point given as a
    ''' spherical coordinate. The start latitude and longitude go through CDbl where they are
    ''' combined with the other type's values.
    ''' </summary>
    Private Function GetPosList(ByVal StartPos As clsPosition, ByVal EndPos As ISphericalCoordinate) As List(Of clsPosition)
        Return New List(Of clsPosition) From {
            New clsPosition(StartPos.Latitude, StartPos.Longitude),
            New clsPosition(CDbl(StartPos.Latitude), EndPos.Longitude),
            New clsPosition(EndPos.Latitude, CDbl(StartPos.Longitude)),
            New clsPosition(EndPos.Latitude, EndPos.Longitude)}
    End Function

    ''' <summary>
    ''' Clears only SRSList, RADSRSList and NATSRSList, while the opposite NAT, AUSOTS and PACOTS
    ''' SRS lists keep their contents. Each clear goes through the property getter, so a list that
    ''' was never created is first created empty.
    ''' </summary>
    Public Sub ClearAllSRSLists()
        ClearSRSList()
        ClearRADSRSList()
        ClearNATSRS()
    End Sub

    Private Sub ClearNATSRS()
        NATSRSList.Clear()
    End Sub

    Private Sub ClearRADSRSList()
        RADSRSList.Clear()
    End Sub

    Private Sub ClearSRSList()
        SRSList.Clear()
    End Sub

    Private m_SRSList As List(Of clsSRSData)
    ''' <summary>
    ''' All SRS Data that is loaded between adep/dep runway threshold
    ''' </summary>
    Public Property SRSList As List(Of clsSRSData)
        Get
            ' Lazy creation means this getter never returns Nothing, and assigning Nothing only
            ' causes a fresh empty list on the next read. The setter keeps the caller's list
            ' instance, so later changes made through either reference are shared. Every list
            ' property below follows this pattern except NoUseSidList and NoUseStarList.
            If m_SRSList Is Nothing Then m_SRSList = New List(Of clsSRSData)
            Return m_SRSList
        End Get
        Set(ByVal value As List(Of clsSRSData))
            m_SRSList = value
        End Set
    End Property

    Private m_RADSRSList As List(Of clsSRSData)
    ''' <summary>
    ''' SRS data loaded from resource vas defined in the AIP, if Radar is active.
    ''' </summary>
    Public Property RADSRSList As List(Of clsSRSData)
        Get
            If m_RADSRSList Is Nothing Then m_RADSRSList = New List(Of clsSRSData)
            Return m_RADSRSList
        End Get
        Set(ByVal value As List(Of clsSRSData))
            m_RADSRSList = value
        End Set
    End Property

    Private m_NATList As List(Of clsNATData)
    ''' <summary>
    ''' All NAT Data that is loaded between adep/dep runway threshold
    ''' </summary>
    Public Property NATList As List(Of clsNATData)
        Get
            If m_NATList Is Nothing Then m_NATList = New List(Of clsNATData)
            Return m_NATList
        End Get
        Set(ByVal value As List(Of clsNATData))
            m_NATList = value
        End Set
    End Property

    Private m_NATOppositeList As List(Of clsNATData)
    ''' <summary>
    ''' All Opposite Direction NAT Data that is loaded between adep/dep runway threshold
    ''' </summary>
    Public Property NATOppositeList As List(Of clsNATData)
        Get
            If m_NATOppositeList Is Nothing Then m_NATOppositeList = New List(Of clsNATData)
            Return m_NATOppositeList
        End Get
        Set(ByVal value As List(Of clsNATData))
            m_NATOppositeList = value
        End Set
    End Property

    Private m_NATSRSList As List(Of clsSRSData)
    ''' <summary>
    ''' All NATSRS Data that is loaded between adep/dep runway threshold
    ''' </summary>
    Public Property NATSRSList As List(Of clsSRSData)
        Get
            If m_NATSRSList Is Nothing Then m_NATSRSList = New List(Of clsSRSData)
            Return m_NATSRSList
        End Get
        Set(ByVal value As List(Of clsSRSData))
            m_NATSRSList = value
        End Set
    End Property
    Private m_NATOppositeSRSList As List(Of clsSRSData)
    ''' <summary>
    ''' All OPPOSITE NATSRS Data that is loaded between adep/dep runway threshold
    ''' </summary>
    Public Property NATOppositeSRSList As List(Of clsSRSData)
        Get
            If m_NATOppositeSRSList Is Nothing Then m_NATOppositeSRSList = New List(Of clsSRSData)
            Return m_NATOppositeSRSList
        End Get
        Set(ByVal value As List(Of clsSRSData))
            m_NATOppositeSRSList = value
        End Set
    End Property


    Private m_AUSOTSList As List(Of clsAUSOTSData)
    ''' <summary>
    ''' All AUSOTS Data that is loaded between adep/dep runway threshold
    ''' </summary>
    Public Property AUSOTSList As List(Of clsAUSOTSData)
        Get
            If m_AUSOTSList Is Nothing Then m_AUSOTSList = New List(Of clsAUSOTSData)
            Return m_AUSOTSList
        End Get
        Set(ByVal value As List(Of clsAUSOTSData))
            m_AUSOTSList = value
        End Set
    End Property

    Private m_AUSOTSSRSList As List(Of clsSRSData)
    ''' <summary>
    ''' All AUSOTSSRS Data that is loaded between adep/dep runway threshold
    ''' </summary>
    Public Property AUSOTSSRSList As List(Of clsSRSData)
        Get
            If m_AUSOTSSRSList Is Nothing Then m_AUSOTSSRSList = New List(Of clsSRSData)
            Return m_AUSOTSSRSList
        End Get
        Set(ByVal value As List(Of clsSRSData))
            m_AUSOTSSRSList = value
        End Set
    End Property


    Private m_PACOTSList As List(Of clsPACOTSData)
    ''' <summary>
    ''' All PACOTS Data that is loaded between adep/dep runway threshold
    ''' </summary>
    Public Property PACOTSList As List(Of clsPACOTSData)
        Get
            If m_PACOTSList Is Nothing Then m_PACOTSList = New List(Of clsPACOTSData)
            Return m_PACOTSList
        End Get
        Set(ByVal value As List(Of clsPACOTSData))
            m_PACOTSList = value
        End Set
    End Property

    Private m_PACOTSSRSList As List(Of clsSRSData)
    ''' <summary>
    ''' All PACOTSSRS Data that is loaded between adep/dep runway threshold
    ''' </summary>
    Public Property PACOTSSRSList As List(Of clsSRSData)
        Get
            If m_PACOTSSRSList Is Nothing Then m_PACOTSSRSList = New List(Of clsSRSData)
            Return m_PACOTSSRSList
        End Get
        Set(ByVal value As List(Of clsSRSData))
            m_PACOTSSRSList = value
        End Set
    End Property

    Private m_SIDSTARCSVList As List(Of clsSIDSTARClosure)
    ''' <summary>
    ''' All SID/STARClosure Data that is loaded between adep/dep runway threshold
    ''' </summary>
    Public Property SIDSTARCSVList As List(Of clsSIDSTARClosure)
        Get
            If m_SIDSTARCSVList Is Nothing Then m_SIDSTARCSVList = New List(Of clsSIDSTARClosure)
            Return m_SIDSTARCSVList
        End Get
        Set(ByVal value As List(Of clsSIDSTARClosure))
            m_SIDSTARCSVList = value
        End Set
    End Property

    Private _ShouldLoadAllSRSDestRoutes As Boolean
    ''' <summary>
    ''' Determines if all the SRS Routes leaving from DEST should be loaded (Based on user input that SRS data should be used)
    ''' </summary>
    Public Property ShouldLoadAllSRSDestRoutes As Boolean
        Get
            Return _ShouldLoadAllSRSDestRoutes
        End Get
        Set(ByVal value As Boolean)
            _ShouldLoadAllSRSDestRoutes = value
        End Set
    End Property

    Private _ShouldAddAdepDepPoint As Boolean
    ''' <summary>
    ''' Determines if an ADEP & Dep point should be added. This is not necessary for a UDWP VIA because the UDWP point handles that already. This is necessary for an UDWP AVOID.
    ''' </summary>
    Public Property ShouldAddAdepDepPoint As Boolean
        Get
            Return _ShouldAddAdepDepPoint
        End Get
        Set(ByVal value As Boolean)
            _ShouldAddAdepDepPoint = value
        End Set
    End Property

    Private _ShouldCreateShortDistanceDCTAutorouteSegments As Boolean
    ''' <summary>
    ''' Determines if short DCT segments should be created.
    ''' </summary>
    Public Property ShouldCreateShortDistanceDCTAutorouteSegments As Boolean
        Get
            Return _ShouldCreateShortDistanceDCTAutorouteSegments
        End Get
        Set(ByVal value As Boolean)
            _ShouldCreateShortDistanceDCTAutorouteSegments = value
        End Set
    End Property


    Private m_UDWPList As List(Of clsUDWP)
    ''' <summary>
    '''  All UDWP data that is loaded based on the UDWP ENTRY and UDWP EXIT fields and the UDWP inter airway field.
    ''' </summary>
    Public Property UDWPList As List(Of clsUDWP)
        Get
            If m_UDWPList Is Nothing Then m_UDWPList = New List(Of clsUDWP)
            Return m_UDWPList
        End Get
        Set(ByVal value As List(Of clsUDWP))
            m_UDWPList = value
        End Set
    End Property

    ''' <summary>
    ''' Stores only the connection string. All other settings keep their field defaults, and ADEP,
    ''' DEST and MapBoundingBox stay Nothing.
    ''' </summary>
    Public Sub New(NavDatabaseConnectionString As String)
        Me.NavDatabaseConnectionString = NavDatabaseConnectionString
    End Sub

    Public Sub New(NavDatabaseConnectionString As String, ByVal ADEP As clsAPT, ByVal DEST As clsAPT, ByVal DistCalcMethod As AutorouteCalcMethod, ByVal Speed As Double, ByVal DrawWeekendRoutes As Boolean, ByVal LoadNAT As Boolean)
        Me.New(NavDatabaseConnectionString)
        Try
            Me.ADEP = ADEP
            Me.DEST = DEST

            ' The box is built only when both airports and both their positions exist. Otherwise
            ' MapBoundingBox stays Nothing until a position setter supplies a pair.
            If Me.ADEP IsNot Nothing AndAlso _
            Me.ADEP.Position IsNot Nothing AndAlso _
            Me.DEST IsNot Nothing AndAlso _
            Me.DEST.Position IsNot Nothing Then
                InitializeBoundingBox(ADEP.Position, DEST.Position)
            End If


            Me.CalcMethod = DistCalcMethod
            ' CInt rounds to the nearest integer, with halves going to the even neighbour, so
            ' 450.5 becomes 450 and 451.5 becomes 452.
            Me.Speed = CInt(Speed)
            Me.UseWeekendRoutes = DrawWeekendRoutes
            ' One argument drives both NAT track use and ForceUsingOTS. Passing False therefore
            ' overrides the UseNATTracks default of True and also leaves ForceUsingOTS off.
            Me.UseNATTracks = LoadNAT
            Me.ForceUsingOTS = LoadNAT
        Catch ex As Exception
            ' Rethrows as a plain Exception that carries the same message and keeps the original
            ' as InnerException, so the specific exception type is no longer what callers catch.
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

    Private _NoUseSidList As List(Of AutorouteProcedureIdentifier)
    ''' <summary>
    ''' Unlike the data lists above, this list and NoUseStarList are not created lazily and read as
    ''' Nothing until assigned.
    ''' </summary>
    Public Property NoUseSidList As List(Of AutorouteProcedureIdentifier)
        Get
            Return _NoUseSidList
        End Get
        Set(ByVal value As List(Of AutorouteProcedureIdentifier))
            _NoUseSidList = value
        End Set
    End Property

    Private _NoUseStarList As List(Of AutorouteProcedureIdentifier)
    Public Property NoUseStarList As List(Of AutorouteProcedureIdentifier)
        Get
            Return _NoUseStarList
        End Get
        Set(ByVal value As List(Of AutorouteProcedureIdentifier))
            _NoUseStarList = value
        End Set
    End Property

    Private _NavDatabaseConnectionString As String
    Public Property NavDatabaseConnectionString As String
        Get
            Return _NavDatabaseConnectionString
        End Get
        Set(value As String)
            _NavDatabaseConnectionString = value
        End Set
    End Property

    ''' <summary>
    ''' Contains the path to weather directory
    ''' </summary>
    Private _WXDirectoryPath As String
    ''' <summary>
    ''' Stores the path as given, without checking that it exists or is well formed.
    ''' </summary>
    Public Property WXDirectoryPath() As String
        Get
            Return _WXDirectoryPath
        End Get
        Set(value As String)
            _WXDirectoryPath = value
        End Set
    End Property

    ''' <summary>
    ''' Contains the path to weather directory
    ''' </summary>
    Private _MetDirectoryPath As String
    Public Property MetDirectoryPath() As String
        Get
            Return _MetDirectoryPath
        End Get
        Set(value As String)
            _MetDirectoryPath = value
        End Set
    End Property


End Class

''' <summary>
''' Holds the airports, timing, track switches, limits and via/avoid lists shared by autoroute start
''' data. The Friend fields are also reachable directly by code in the same assembly.
''' </summary>
Public Class clsAutorouteStartDataBaseClass
    ''' <summary>
    ''' The Distance default makes GetDistanceCalculator build a GCDistanceCalculator unless a
    ''' caller or the derived constructor picks another method.
    ''' </summary>
    Public CalcMethod As AutorouteCalcMethod = AutorouteCalcMethod.Distance
    Friend DistanceCalculator As DistanceCalculator
    ''' <summary>
    ''' Backing fields for ADEP and DEST. Same-assembly code that writes them directly skips the
    ''' properties, which only store the value in any case.
    ''' </summary>
    Friend pADEP As clsAPT
    Friend pDEST As clsAPT
    ''' <summary>
    ''' Changing ADEP or DEST after construction does not rebuild the derived class's bounding box.
    ''' Only the constructor builds the box from the airports.
    ''' </summary>
    Public Property ADEP As clsAPT
        Get
            Return pADEP
        End Get
        Set(value As clsAPT)
            pADEP = value
        End Set
    End Property
    Public Property DEST As clsAPT
        Get
            Return pDEST
        End Get
        Set(value As clsAPT)
            pDEST = value
        End Set
    End Property

    Friend pSTD As DateTime
    'new process has been introduced with Fastrouting after release Long Term
    Public Property STD As DateTime
        Get
            Return pSTD
        End Get
        Set(value As DateTime)
            pSTD = value
        End Set
    End Property

    Public Speed As Integer

    Public UseWeekendRoutes As Boolean = False
    ''' <summary>
    ''' NAT, AUSOTS and PACOTS track use all default to True, and weekend routes default to False.
    ''' Each track group has its own westbound and eastbound start and end times, which hold
    ''' DateTime's default value until set.
    ''' </summary>
    Public UseNATTracks As Boolean = True
    Public UseOppositeNATTracks As Boolean = True
    Public NATStartTimeWestBound As DateTime
    Public NATEndTimeWestBound As DateTime
    Public NATStartTimeEastBound As DateTime
    Public NATEndTimeEastBound As DateTime

    Public UseAUSOTSTracks As Boolean = True
    Public AUSOTSStartTimeWestBound As DateTime
    Public AUSOTSEndTimeWestBound As DateTime
    Public AUSOTSStartTimeEastBound As DateTime
    Public AUSOTSEndTimeEastBound As DateTime

    Public UsePACOTSTracks As Boolean = True
    Public PACOTSStartTimeWestBound As DateTime
    Public PACOTSEndTimeWestBound As DateTime
    Public PACOTSStartTimeEastBound As DateTime
    Public PACOTSEndTimeEastBound As DateTime

    Public StartRoute As clsRoute
    Public OrigBLPos As Navigation.clsPosition
    Public OrigTRPos As Navigation.clsPosition

    Public LoadAll As Boolean
    Public CDR2Closed As Boolean
    Public ACFTType As String
    Public MaxDistance As Double
    ''' <summary>
    ''' These numeric limits start with the defaults shown here. The code in this document only
    ''' stores them, so any run may overwrite them.
    ''' </summary>
    Public StopDistBuffer As Double = 2
    Public MaxDistMinBuffer As Integer = 50
    Public MaxRouteDistFactor As Double = 30
    Public MaxCourseDiff As Integer = 70
    Public ArrDist As Integer = 100
    Public StarArrDist As Integer = 25
    Public UseLowerAwysNearDest As Boolean = False
    Public UseTacanRoutes As Boolean = False
    Public FromItem As AutorouteStartItem
    Public ToItem As AutorouteEndItem
    Public Flightlevel As Integer
    Public OrigFlightlevel As Integer
    Public ATCFlightlevel As Integer
    Public OrigATCFlightlevel As Integer
    Public AvoidFIR As String
    Public LimitSetting As AutorouteLimitSetting
    Public ReloadSegments As Boolean
    Public StartUpMode As PPSData.FastroutingMode
    Public FindNAVPrecision As Integer
    ''' <summary>
    ''' Both lists are created with the instance and start empty, so they are Nothing only if a
    ''' caller replaces them with Nothing.
    ''' </summary>
    Public ViaList As New List(Of SelnoTix.NavigationDatabase.Interfaces.IPoint)
    Public NotViaList As New List(Of SelnoTix.NavigationDatabase.Interfaces.IPoint)
    Public ArrivalRoutesExists As Boolean = False
    Public GuidString As String
    Public AllowReturningPseudoWaypoints As Boolean
    Public ForceUsingOTS As Boolean

    ''' <summary>
    ''' Builds a calculator only while the DistanceCalculator field is Nothing. A Distance
    ''' CalcMethod gives a GCDistanceCalculator, and any other method gives a
    ''' CALVELIADistanceCalculator constructed with this instance. The new object is returned to the
    ''' caller and not assigned to the field.
    ''' </summary>
    Public Function GetDistanceCalculator() As DistanceCalculator
        GetDistanceCalculator = Nothing
        Try
            If DistanceCalculator Is Nothing Then
                If CalcMethod = AutorouteCalcMethod.Distance Then
                    GetDistanceCalculator = New GCDistanceCalculator
                Else
                    GetDistanceCalculator = New CALVELIADistanceCalculator(Me)
                End If
            End If
        Catch ex As Exception
            ' Any failure is rethrown as a plain Exception whose message is the original's full
            ' ToString text, stack trace included, with no InnerException attached.
            Throw New Exception(ex.ToString)
        End Try

    End Function
End Class
