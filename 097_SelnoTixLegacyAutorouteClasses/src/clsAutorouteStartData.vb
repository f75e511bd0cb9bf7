' Holds the inputs an autorouting run starts from, plus the route object built from segments.
' clsAutorouteStartDataBaseClass applies default limits and switches in its constructor.
' clsAutorouteStartData adds the ADEP and DEST values, end points, segment dictionaries and lazily
' created lists of loaded segment data, and rebuilds MapBoundingBox whenever the departure item,
' end position or corner positions are set. clsRoute keeps two ordered segment lists, RouteStart
' followed by RouteSegments, whose Dist values together make up RouteDistance.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports SelnoTix.Utility.ASMath
Imports SelnoTix.Utility.ASGeometry
Imports SelnoTix.Utility.ASGeometry.Coordinates
Imports SelnoTix.Utility.ASGeometry.Primitives
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.Utility.ASMath
Imports SelnoTix.Utility
Imports SelnoTix.NavigationDatabase.Interfaces
Imports System.Linq

''' <summary>
''' Include only data required at start of Autorouting algorithm.
''' </summary>
''' <remarks></remarks>
Public Class clsAutorouteStartData
    Inherits clsAutorouteStartDataBaseClass

#Region "Public Variables"

    Public Debug As Boolean = False
    ''' <summary>
    ''' Both segment dictionaries are created empty with the object; as public fields they can be
    ''' replaced outright by any caller.
    ''' </summary>
    Public AutoRouteSegments As Dictionary(Of String, clsAutoRouteSegment) = New Dictionary(Of String, clsAutoRouteSegment)
    Public LowerAutoRouteSegments As Dictionary(Of String, clsAutoRouteSegment) = New Dictionary(Of String, clsAutoRouteSegment)
    Public FromItemList As List(Of AutorouteDeparturePoint) = New List(Of AutorouteDeparturePoint)

    ''' <summary>
    ''' Backing fields for DepItem and EndPosition; their setters rebuild MapBoundingBox from these
    ''' two.
    ''' </summary>
    Private m_DepItem As IPoint
    Private m_EndPosition As clsPosition

    ''' <summary>
    ''' Replaced, never updated in place, by whichever InitializeBoundingBox call last received two
    ''' non-null inputs; it stays Nothing until that happens.
    ''' </summary>
    Private m_MapBoundingBox As ASBoundingBox

    ''' <summary>
    ''' Backing fields for the explicit corner properties, which also feed MapBoundingBox.
    ''' </summary>
    Private m_BottomLeftPosition As clsPosition
    Private m_TopRightPosition As clsPosition

    Public ArrPoints As Dictionary(Of String, clsPosition) = New Dictionary(Of String, clsPosition)

    Public EndPointID As String
    Public ViaItem As IPoint
    Public EdgeGroups As List(Of String) = New List(Of String)
    Public EdgeGroupRelation As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)

    Public RouteOptResultCode As String
    Public RouteOptResult As String

    Public ShouldUseIntersectsAvoidFIRMethod As Boolean = True

#End Region

#Region "Properties"

    ''' <summary>
    ''' Setting DepItem rebuilds MapBoundingBox from the new item and the current EndPosition, but
    ''' only when the item, its Position and EndPosition are all non-null; otherwise the previous
    ''' box is kept. Setting DepItem and EndPosition in either order therefore yields a box spanning
    ''' the two once both are present.
    ''' </summary>
    Public Property DepItem As IPoint
        Set(ByVal value As IPoint)
            m_DepItem = value
            InitializeBoundingBox(DepItem, EndPosition)
        End Set
        Get
            ' In Visual Basic, assigning to the property's own name inside Get sets the return
            ' value; it does not call the setter, so reading never rebuilds the box.
            DepItem = m_DepItem
        End Get
    End Property

    Public Property EndPosition As clsPosition
        Set(ByVal value As clsPosition)
            m_EndPosition = value
            ' Reads DepItem through its getter; a box built earlier from the corner positions or
            ' from ADEP and DEST is overwritten here once both ends are known.
            InitializeBoundingBox(DepItem, EndPosition)
        End Set
        Get
            EndPosition = m_EndPosition
        End Get
    End Property

    ''' <summary>
    ''' The overloads form a chain that narrows each input to a coordinate and ends in the
    ''' ICoordinate pair version, which alone assigns MapBoundingBox. Any Nothing input stops the
    ''' chain silently and leaves the old box in place. This one forwards the point's Position with
    ''' the given end position to whichever overload matches that Position's type.
    ''' </summary>
    Private Sub InitializeBoundingBox(point As IPoint, position As clsPosition)
        If point IsNot Nothing AndAlso point.Position IsNot Nothing Then
            InitializeBoundingBox(point.Position, position)
        End If
    End Sub

    ''' <summary>
    ''' Converts both positions' latitude and longitude to Double spherical coordinates, latitude
    ''' first, before building the box.
    ''' </summary>
    Private Sub InitializeBoundingBox(position1 As clsPosition, position2 As clsPosition)
        If position1 IsNot Nothing AndAlso position2 IsNot Nothing Then
            InitializeBoundingBox(
                New ASSphereCoord2D(CDbl(position1.Latitude), CDbl(position1.Longitude)),
                New ASSphereCoord2D(CDbl(position2.Latitude), CDbl(position2.Longitude)))
        End If
    End Sub

    ''' <summary>
    ''' Used when one end is already a coordinate; only the clsPosition end is converted.
    ''' </summary>
    Private Sub InitializeBoundingBox(coordinate As ICoordinate, position As clsPosition)
        If coordinate IsNot Nothing AndAlso position IsNot Nothing Then
            InitializeBoundingBox(coordinate, New ASSphereCoord2D(CDbl(position.Latitude), CDbl(position.Longitude)))
        End If
    End Sub

    ''' <summary>
    ''' The only place the box is assigned; it goes through the private setter, so outside code can
    ''' read the box but not replace it.
    ''' </summary>
    Private Sub InitializeBoundingBox(coordinate1 As ICoordinate, coordinate2 As ICoordinate)
        If coordinate1 IsNot Nothing AndAlso coordinate2 IsNot Nothing Then
            MapBoundingBox = New ASBoundingBox(coordinate1, coordinate2)
        End If
    End Sub

    Public Property MapBoundingBox As ASBoundingBox
        Get
            Return m_MapBoundingBox
        End Get
        Private Set(value As ASBoundingBox)
            m_MapBoundingBox = value
        End Set
    End Property

    ''' <summary>
    ''' Setting either corner rebuilds the box from both corners once both are non-null, so
    ''' MapBoundingBox reflects whichever pair was completed last among the corners,
    ''' DepItem/EndPosition and the constructor's ADEP/DEST.
    ''' </summary>
    Public Property BottomLeftPosition As clsPosition
        Set(ByVal value As clsPosition)
            m_BottomLeftPosition = value
            InitializeBoundingBox(BottomLeftPosition, TopRightPosition)
        End Set
        Get
            BottomLeftPosition = m_BottomLeftPosition
        End Get
    End Property

    Public Property TopRightPosition As clsPosition
        Set(ByVal value As clsPosition)
            m_TopRightPosition = value
            InitializeBoundingBox(BottomLeftPosition, TopRightPosition)
        End Set
        Get
            TopRightPosition = m_TopRightPosition
        End Get
    End Property

    ''' <summary>
    ''' Returns False both when the ArrPoints field has been set to Nothing and when it is empty.
    ''' </summary>
    Public ReadOnly Property ArrPointsExists As Boolean
        Get
            Return ArrPoints IsNot Nothing AndAlso ArrPoints.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Builds the four corners of the latitude/longitude rectangle spanned by two positions, in the
    ''' order start, start-lat/end-lon, end-lat/start-lon, end. For start (10, 20) and end (30, 40)
    ''' the list is (10,20), (10,40), (30,20), (30,40), so the second and third entries are diagonal
    ''' to each other rather than adjacent.
    ''' </summary>
    Private Function GetPosList(StartPos As clsPosition, EndPos As clsPosition) As List(Of clsPosition)
        Dim Positions As List(Of clsPosition)
        Positions = New List(Of clsPosition)
        Positions.Add(New clsPosition(StartPos.Latitude, StartPos.Longitude))
        Positions.Add(New clsPosition(StartPos.Latitude, EndPos.Longitude))
        Positions.Add(New clsPosition(EndPos.Latitude, StartPos.Longitude))
        Positions.Add(New clsPosition(EndPos.Latitude, EndPos.Longitude))
        Return Positions
    End Function

    ''' <summary>
    ''' Same corner order as the clsPosition overload; the start values pass through CDbl so they
    ''' pair with the coordinate's values in the clsPosition constructor.
    ''' </summary>
    Private Function GetPosList(StartPos As clsPosition, EndPos As ISphericalCoordinate) As List(Of clsPosition)
        Dim Positions As List(Of clsPosition)
        Positions = New List(Of clsPosition)
        Positions.Add(New clsPosition(StartPos.Latitude, StartPos.Longitude))
        Positions.Add(New clsPosition(CDbl(StartPos.Latitude), EndPos.Longitude))
        Positions.Add(New clsPosition(EndPos.Latitude, CDbl(StartPos.Longitude)))
        Positions.Add(New clsPosition(EndPos.Latitude, EndPos.Longitude))
        Return Positions
    End Function

#End Region

#Region "Standard Route Segment NavItems"

    ''' <summary>
    ''' Empties SRSList, RADSRSList and NATSRSList only; NATList, NATOppositeList,
    ''' NATOppositeSRSList, AUSOTSList, AUSOTSSRSList, PACOTSSRSList and SIDSTARCSVList keep their
    ''' contents. The lists are cleared in place, so any other holder of the same list instance sees
    ''' it emptied.
    ''' </summary>
    Public Sub ClearAllSRSLists()
        ClearSRSList()
        ClearRADSRSList()
        ClearNATSRS()
    End Sub

    Private Sub ClearNATSRS()
        ' Goes through the property getter, which first creates an empty list if the backing field
        ' is Nothing, so clearing never meets a null list.
        NATSRSList.Clear()
    End Sub

    Private Sub ClearRADSRSList()
        RADSRSList.Clear()
    End Sub

    Private Sub ClearSRSList()
        SRSList.Clear()
    End Sub

    ''' <summary>
    ''' Every list property in this class follows one pattern: the getter lazily creates an empty
    ''' list, so reads never return Nothing, and the setter stores the given instance without
    ''' copying it. Assigning Nothing just means a fresh empty list appears on the next read.
    ''' </summary>
    Private m_SRSList As List(Of clsSRSData)
    ''' <summary>
    ''' All standard route segments loaded
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SRSList As List(Of clsSRSData)
        Get
            If m_SRSList Is Nothing Then
                m_SRSList = New List(Of clsSRSData)
            End If
            Return m_SRSList
        End Get
        Set(ByVal value As List(Of clsSRSData))
            m_SRSList = value
        End Set
    End Property

    Private m_RADSRSList As List(Of clsSRSData)
    ''' <summary>
    ''' Only RADS standard route segments loaded
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property RADSRSList As List(Of clsSRSData)
        Get
            If m_RADSRSList Is Nothing Then
                m_RADSRSList = New List(Of clsSRSData)
            End If
            Return m_RADSRSList
        End Get
        Set(ByVal value As List(Of clsSRSData))
            m_RADSRSList = value
        End Set
    End Property

    Private m_NATList As List(Of clsNATData)
    ''' <summary>
    ''' NAT standard route segments list
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property NATList As List(Of clsNATData)
        Get
            If m_NATList Is Nothing Then
                m_NATList = New List(Of clsNATData)
            End If
            Return m_NATList
        End Get
        Set(ByVal value As List(Of clsNATData))
            m_NATList = value
        End Set
    End Property

    Private m_NATOppositeList As List(Of clsNATData)
    ''' <summary>
    ''' Opposite ways NAT standard route segments list
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property NATOppositeList As List(Of clsNATData)
        Get
            If m_NATOppositeList Is Nothing Then
                m_NATOppositeList = New List(Of clsNATData)
            End If
            Return m_NATOppositeList
        End Get
        Set(ByVal value As List(Of clsNATData))
            m_NATOppositeList = value
        End Set
    End Property

    Private m_NATSRSList As List(Of clsSRSData)

    Public Property NATSRSList As List(Of clsSRSData)
        Get
            If m_NATSRSList Is Nothing Then
                m_NATSRSList = New List(Of clsSRSData)
            End If
            Return m_NATSRSList
        End Get
        Set(ByVal value As List(Of clsSRSData))
            m_NATSRSList = value
        End Set
    End Property

    Private m_NATOppositeSRSList As List(Of clsSRSData)

    Public Property NATOppositeSRSList As List(Of clsSRSData)
        Get
            If m_NATOppositeSRSList Is Nothing Then
                m_NATOppositeSRSList = New List(Of clsSRSData)
            End If
            Return m_NATOppositeSRSList
        End Get
        Set(ByVal value As List(Of clsSRSData))
            m_NATOppositeSRSList = value
        End Set
    End Property

    Private m_AUSOTSList As List(Of clsAUSOTSData)
    ''' <summary>
    ''' AUSOTS standard route segments list
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AUSOTSList As List(Of clsAUSOTSData)
        Get
            If m_AUSOTSList Is Nothing Then
                m_AUSOTSList = New List(Of clsAUSOTSData)
            End If
            Return m_AUSOTSList
        End Get
        Set(ByVal value As List(Of clsAUSOTSData))
            m_AUSOTSList = value
        End Set
    End Property

    Private m_AUSOTSSRSList As List(Of clsSRSData)

    Public Property AUSOTSSRSList As List(Of clsSRSData)
        Get
            If m_AUSOTSSRSList Is Nothing Then
                m_AUSOTSSRSList = New List(Of clsSRSData)
            End If
            Return m_AUSOTSSRSList
        End Get
        Set(ByVal value As List(Of clsSRSData))
            m_AUSOTSSRSList = value
        End Set
    End Property

    Private m_PACOTSSRSList As List(Of clsSRSData)

    Public Property PACOTSSRSList As List(Of clsSRSData)
        Get
            If m_PACOTSSRSList Is Nothing Then
                m_PACOTSSRSList = New List(Of clsSRSData)
            End If
            Return m_PACOTSSRSList
        End Get
        Set(ByVal value As List(Of clsSRSData))
            m_PACOTSSRSList = value
        End Set
    End Property

    Private m_SIDSTARCSVList As List(Of clsSIDSTARClosure)
    ''' <summary>
    ''' SID STAR CSV list
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SIDSTARCSVList As List(Of clsSIDSTARClosure)
        Get
            If m_SIDSTARCSVList Is Nothing Then
                m_SIDSTARCSVList = New List(Of clsSIDSTARClosure)
            End If
            Return m_SIDSTARCSVList
        End Get
        Set(ByVal value As List(Of clsSIDSTARClosure))
            m_SIDSTARCSVList = value
        End Set
    End Property

    ''' <summary>
    ''' Load all SRS destination data
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ShouldLoadAllSRSDestRoutes As Boolean

    ''' <summary>
    ''' Add ADEP/DEP point as a via in the auto-route calculation 
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ShouldAddAdepDepPoint As Boolean

    ''' <summary>
    ''' Create and use short distance DCT autoroute segments
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ShouldCreateShortDistanceDCTAutorouteSegments As Boolean

#End Region

#Region "UDWP Data"

    ''' <summary>
    ''' Same lazy pattern as the segment lists: never Nothing when read, and the assigned instance
    ''' is stored as is.
    ''' </summary>
    Private m_UDWPList As List(Of clsUDWPData)

    Public Property UDWPList As List(Of clsUDWPData)
        Get
            If m_UDWPList Is Nothing Then
                m_UDWPList = New List(Of clsUDWPData)
            End If
            Return m_UDWPList
        End Get
        Set(ByVal value As List(Of clsUDWPData))
            m_UDWPList = value
        End Set
    End Property

#End Region

    Public Property Cancelled As Boolean

    ''' <summary>
    ''' Same effect as assigning the public Debug field directly.
    ''' </summary>
    Public Sub SetDebug(ByVal debugValue As Boolean)
        Debug = debugValue
    End Sub

#Region "Creator"

    ''' <summary>
    ''' Private, so outside construction always goes through the full constructor below. MyBase.New
    ''' runs first and applies the base-class defaults; NoUseSidList and NoUseStarList then start
    ''' empty rather than Nothing.
    ''' </summary>
    Private Sub New(ByVal databaseConnectionString As String)
        MyBase.New()
        NavDatabaseConnectionString = databaseConnectionString
        NoUseSidList = New List(Of AutorouteProcedureIdentifier)()
        NoUseStarList = New List(Of AutorouteProcedureIdentifier)()
    End Sub

    ''' <summary>
    ''' DrawWeekendRoutes and LoadNAT overwrite the base defaults for UseWeekendRoutes (False) and
    ''' UseNATTracks (True); every other base default stays as the base constructor set it.
    ''' </summary>
    Public Sub New(navDatabaseConnectionString As String,
                   ByVal ADEP As clsAPT,
                   ByVal DEST As clsAPT,
                   ByVal DistCalcMethod As AutorouteCalcMethod,
                   ByVal Speed As Double,
                   ByVal DrawWeekendRoutes As Boolean,
                   ByVal LoadNAT As Boolean)

        Me.New(navDatabaseConnectionString)

        Try

            Me.ADEP = ADEP
            Me.DEST = DEST

            If Me.ADEP IsNot Nothing AndAlso Me.ADEP.Position IsNot Nothing AndAlso
               Me.DEST IsNot Nothing AndAlso Me.DEST.Position IsNot Nothing Then
                ' Seeds the box from the two Position values through the overload matching their
                ' type; a later DepItem or EndPosition assignment replaces this box.
                InitializeBoundingBox(ADEP.Position, DEST.Position)
            End If

            Me.CalcMethod = DistCalcMethod
            ' CInt rounds to the nearest integer with halves going to the even neighbour, so 450.5
            ' becomes 450 and 451.5 becomes 452; a value outside the Integer range raises
            ' OverflowException, which the handler below wraps.
            Me.Speed = CInt(Speed)

            Me.UseWeekendRoutes = DrawWeekendRoutes
            Me.UseNATTracks = LoadNAT

        Catch ex As Exception
            ' Rethrows as a plain Exception with the same message and the original kept as
            ' InnerException, so a caller looking for a specific exception type must inspect
            ' InnerException.
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Set to empty lists by the private constructor; as auto-properties they can still be replaced
    ''' by callers.
    ''' </summary>
    Public Property NoUseSidList As List(Of AutorouteProcedureIdentifier)

    Public Property NoUseStarList As List(Of AutorouteProcedureIdentifier)

    Public Property NavDatabaseConnectionString As String

    Public Property WXDirectoryPath As String

    Public Property MetDirectoryPath As String

    Public Property AccountIdentifier As String

End Class

''' <summary>
''' Carries the routing limits and switches; its constructor is the only place defaults are set, so
''' members it skips, such as MaxDistance, Flightlevel, AvoidFIR and StartRoute, start at zero or
''' Nothing.
''' </summary>
Public Class clsAutorouteStartDataBaseClass

#Region "Public Variables"

    Public CalcMethod As AutorouteCalcMethod
    ''' <summary>
    ''' Friend backing fields let code in the same assembly read or write ADEP, DEST and STD
    ''' directly, since the properties add no logic of their own.
    ''' </summary>
    Friend pADEP As clsAPT
    Friend pDEST As clsAPT
    Friend pSTD As Date
    ''' <summary>
    ''' CSV Via data not loaded
    ''' </summary>
    ''' <remarks></remarks>
    Public CSVViaNotViaLoaded As Boolean
    Public Speed As Integer
    Public UseWeekendRoutes As Boolean
    Public UseNATTracks As Boolean
    ''' <summary>
    ''' Use NAT tracks in opposite direction
    ''' </summary>
    ''' <remarks></remarks>
    Public UseOppositeNATTracks As Boolean
    ''' <summary>
    ''' None of the track time windows get a default, so each starts at DateTime.MinValue until
    ''' assigned.
    ''' </summary>
    Public NATStartTimeWestBound As DateTime
    Public NATEndTimeWestBound As DateTime
    Public NATStartTimeEastBound As DateTime
    Public NATEndTimeEastBound As DateTime
    Public UseAUSOTSTracks As Boolean
    Public AUSOTSStartTimeWestBound As DateTime
    Public AUSOTSEndTimeWestBound As DateTime
    Public AUSOTSStartTimeEastBound As DateTime
    Public AUSOTSEndTimeEastBound As DateTime
    Public UsePACOTSTracks As Boolean
    Public PACOTSStartTimeWestBound As DateTime
    Public PACOTSEndTimeWestBound As DateTime
    Public PACOTSStartTimeEastBound As DateTime
    Public PACOTSEndTimeEastBound As DateTime

    Public StartRoute As clsRoute

    Public OrigBLPos As clsPosition
    Public OrigTRPos As clsPosition
    Public LoadAll As Boolean

    'If not valid time then do not load TMA routes as they are minified
    'Otherwise, check if times overlap any of the given days
    Public CDR2Closed As Boolean

    Public ACFTType As String

    Public MaxDistance As Double
    Public StopDistBuffer As Double
    Public MaxDistMinBuffer As Integer
    Public MaxRouteDistFactor As Double
    Public MaxCourseDiff As Integer
    Public ArrDist As Integer
    Public StarArrDist As Integer
    ''' <summary>
    ''' Use the lower airways if within arr range of dest
    ''' </summary>
    ''' <remarks></remarks>
    Public Property UseLowerAwysNearDest As Boolean
    Public UseTacanRoutes As Boolean

    Public FromItem As AutorouteStartItem
    Public ToItem As AutorouteEndItem
    Public Flightlevel As Integer
    Public OrigFlightlevel As Integer
    Public ATCFlightlevel As Integer
    Public OrigATCFlightlevel As Integer

    Public AvoidFIR As String
    Public LimitSetting As AutorouteLimitSetting
    Public ReloadSegments As Boolean
    'Used for FindNav
    Public FindNAVPrecision As Integer

    'Used in reroute situations 
    Public ViaList As List(Of IPoint)
    'Used in reroute situations 
    Public NotViaList As List(Of IPoint)

    'Guid of autoroute
    Public GuidString As String

    ''' <summary>
    ''' Returning waypoints that arent true waypoints, such as pseudo waypoints and in general points that arent defined as a point in the db is generally not allowed in the interface.
    ''' In some DLLs this is allowed such as when searching for waypoints and then returning the pseudo waypoints.
    ''' </summary>
    ''' <remarks></remarks>
    Public AllowReturningPseudoWaypoints As Boolean

    Public ForceUsingOTS As Boolean

    ''' <summary>
    ''' ADEP. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ADEP As clsAPT
        Get
            Return pADEP
        End Get
        Set(ByVal value As clsAPT)
            pADEP = value
        End Set
    End Property


    ''' <summary>
    ''' DEST.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property DEST As clsAPT
        Get
            Return pDEST
        End Get
        Set(ByVal value As clsAPT)
            pDEST = value
        End Set
    End Property

    Public Property STD As Date
        Get
            Return pSTD
        End Get
        Set(ByVal value As Date)
            pSTD = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' NAT (both directions), AUSOTS and PACOTS tracks start enabled, while UseWeekendRoutes,
    ''' UseLowerAwysNearDest and UseTacanRoutes start disabled. ViaList and NotViaList start empty
    ''' so callers can add to them without a null check.
    ''' </summary>
    Public Sub New()
        CalcMethod = AutorouteCalcMethod.Distance
        CSVViaNotViaLoaded = False
        UseWeekendRoutes = False
        UseNATTracks = True
        UseOppositeNATTracks = True
        UseAUSOTSTracks = True
        UsePACOTSTracks = True
        StopDistBuffer = 2
        MaxDistMinBuffer = 50
        MaxRouteDistFactor = 30
        MaxCourseDiff = 70
        ArrDist = 100
        StarArrDist = 25
        UseLowerAwysNearDest = False
        UseTacanRoutes = False
        ViaList = New List(Of IPoint)
        NotViaList = New List(Of IPoint)
        ' ArrivalRoutesExists is a field declared below the constructor; the assignment only makes
        ' its False default explicit.
        ArrivalRoutesExists = False
    End Sub

    Public ArrivalRoutesExists As Boolean

End Class

''' <summary>
''' An ordered route: RouteStart holds the leading segments and RouteSegments the rest, and
''' CalculateDistance and ToString walk them in that order.
''' </summary>
Public Class clsRoute
    Implements IDisposable

#Region "Private Variables"

    ''' <summary>
    ''' Both lists start empty on every construction path, but constructors that receive a list
    ''' replace them with the caller's instance, which then stays shared with the caller.
    ''' </summary>
    Private pRouteSegments As New List(Of clsAutoRouteSegment)
    Private pRouteStart As New List(Of clsAutoRouteSegment)
    Private _Adep As clsAPT
    Private _Dest As clsAPT
    Private _Deppoint As String
    Private _EndPosition As clsPosition
    ''' <summary>
    ''' Only as current as the last CalculateDistance, AddSegment or explicit assignment; nothing
    ''' recomputes it when the lists are changed directly.
    ''' </summary>
    Private _RouteDistance As Double
    Private _Complete As Boolean
    Private _IsArrivalRoute As Boolean
    Private _Id As String
    Private _Via As String
    Private _ErrorString As String

#End Region

#Region "Publich Properties"

    ''' <summary>
    ''' The private setter lets constructors and Dispose swap the list, while outside code can only
    ''' change the returned list in place.
    ''' </summary>
    Public Property RouteSegments As List(Of clsAutoRouteSegment)
        Get
            Return pRouteSegments
        End Get
        Private Set(ByVal value As List(Of clsAutoRouteSegment))
            pRouteSegments = value
        End Set
    End Property

    Public Property RouteStart As List(Of clsAutoRouteSegment)
        Get
            Return pRouteStart
        End Get
        Private Set(ByVal value As List(Of clsAutoRouteSegment))
            pRouteStart = value
        End Set
    End Property

    Public ReadOnly Property Adep As clsAPT
        Get
            Return _Adep
        End Get
    End Property

    Public ReadOnly Property Dest As clsAPT
        Get
            Return _Dest
        End Get
    End Property

    Public ReadOnly Property Deppoint As String
        Get
            Return _Deppoint
        End Get
    End Property

    ''' <summary>
    ''' Filled from Dest.Position by the constructors that take Dest; stays Nothing otherwise or
    ''' when Dest is Nothing.
    ''' </summary>
    Public ReadOnly Property EndPosition As clsPosition
        Get
            Return _EndPosition
        End Get
    End Property

    Public Property RouteDistance As Double
        Get
            Return _RouteDistance
        End Get
        Set(ByVal value As Double)
            _RouteDistance = value
        End Set
    End Property

    Public Property Complete As Boolean
        Get
            Return _Complete
        End Get
        Set(ByVal value As Boolean)
            _Complete = value
        End Set
    End Property

    Public Property IsArrivalRoute As Boolean
        Get
            Return _IsArrivalRoute
        End Get
        Set(ByVal value As Boolean)
            _IsArrivalRoute = value
        End Set
    End Property

    Public Property Id As String
        Get
            Return _Id
        End Get
        Set(ByVal value As String)
            _Id = value
        End Set
    End Property

    Public Property Via As String
        Get
            Return _Via
        End Get
        Set(ByVal value As String)
            _Via = value
        End Set
    End Property

    Public Property ErrorString As String
        Get
            Return _ErrorString
        End Get
        Set(ByVal value As String)
            _ErrorString = value
        End Set
    End Property

#End Region

#Region "Creator"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Leaves RouteSegments empty and RouteDistance at zero; no distance is computed from
    ''' RouteStart here.
    ''' </summary>
    Public Sub New(ByVal Adep As clsAPT, ByVal RouteStart As List(Of clsAutoRouteSegment), ByVal Dest As clsAPT)
        _Adep = Adep
        Me.RouteStart = RouteStart
        _Dest = Dest
        If Dest IsNot Nothing Then
            _EndPosition = Dest.Position
        End If
    End Sub

    'Added this constructor to be able to pass a list of route segments instead of individual items. This makes life easier.
    Public Sub New(ByVal RouteSegments As List(Of clsAutoRouteSegment))
        ' RouteStart keeps its initial empty list, so the computed distance is the sum over the
        ' given segments alone; Adep, Dest and EndPosition stay Nothing.
        Me.RouteSegments = RouteSegments
        CalculateDistance()
    End Sub

    Public Sub New(ByVal Adep As clsAPT, ByVal Deppoint As String, ByVal RouteSegments As List(Of clsAutoRouteSegment), ByVal Dest As clsAPT, ByVal RouteDistance As Double, ByVal RouteStart As List(Of clsAutoRouteSegment), ByVal IsArrivalRoute As Boolean, ByVal Via As String)
        ' Chains to the Adep/RouteStart/Dest constructor, then takes RouteDistance as given rather
        ' than recomputing it from the lists, so a stale value passed in is kept.
        Me.New(Adep, RouteStart, Dest)
        Me.RouteSegments = RouteSegments
        Me.RouteDistance = RouteDistance
        _Deppoint = Deppoint
        Me.IsArrivalRoute = IsArrivalRoute
        Me.Via = Via
    End Sub

#End Region

    Public Sub CalculateDistance()
        ' Resets to zero, then sums Dist over RouteStart followed by RouteSegments; start segments
        ' of 12 and 30 with route segments of 40 and 18 give 100, and two empty lists give 0.
        RouteDistance = 0
        For m = 0 To RouteStart.Count - 1
            Dim Segment As clsAutoRouteSegment = RouteStart(m)
            RouteDistance += Segment.Dist
        Next
        For n = 0 To RouteSegments.Count - 1
            Dim Segment As clsAutoRouteSegment = RouteSegments(n)
            RouteDistance += Segment.Dist
        Next
    End Sub

    ''' <summary>
    ''' Appends and adds Dist incrementally instead of recomputing the total; a segment whose from
    ''' and to points share an identifier is dropped and leaves the distance unchanged.
    ''' </summary>
    Public Sub AddSegment(ByVal Segment As clsAutoRouteSegment)
        'Add segment unless it connects to itself
        If Not AreEqual(Segment.FromPoint, Segment.ToPoint) Then
            RouteSegments.Add(Segment)
            RouteDistance += Segment.Dist
        End If
    End Sub

    Private Function AreEqual(ByVal fromPoint As IPoint, ByVal toPoint As IPoint) As Boolean
        ' Points count as equal by Identifier alone, so two distinct point objects with the same
        ' identifier match.
        Return fromPoint.Identifier = toPoint.Identifier
    End Function

    Public Function GetLastSegment() As clsAutoRouteSegment
        ' Only looks at RouteSegments, so a route whose segments are all in RouteStart returns
        ' Nothing.
        If RouteSegments.Count > 0 Then
            Return RouteSegments(RouteSegments.Count - 1)
        End If
        Return Nothing
    End Function

    Public Function Clone() As clsRoute
        ' GetRange returns new List instances, so adding to or removing from the clone's lists
        ' leaves this route's lists alone, yet the segment objects inside are shared.
        ' RouteDistance is copied rather than recalculated, and Id, ErrorString and Complete are
        ' not carried over, so they start at their defaults in the clone.
        Dim ResultRoutes As List(Of clsAutoRouteSegment) = New List(Of clsAutoRouteSegment)()
        Dim ResultRoutesStart As List(Of clsAutoRouteSegment) = New List(Of clsAutoRouteSegment)()

        If RouteSegments.Count > 0 Then
            ResultRoutes = RouteSegments.GetRange(0, RouteSegments.Count)
        End If

        If RouteStart.Count > 0 Then
            ResultRoutesStart = RouteStart.GetRange(0, RouteStart.Count)
        End If

        Dim CloneClsRoute As clsRoute = New clsRoute(Adep, Deppoint, ResultRoutes, Dest, RouteDistance, ResultRoutesStart, IsArrivalRoute, Via)

        Return CloneClsRoute
    End Function

    Public Overrides Function ToString() As String
        ' Lists the Adep Id, then the ToPoint identifier of each segment in RouteStart and then
        ' RouteSegments, each followed by a comma and space. With Adep A1 and segments ending at P
        ' and Q the result is "A1, P, Q". Nothing segments are passed over, and an entry that
        ' throws while formatting is skipped rather than failing the call.
        Dim SegConTxt As Text.StringBuilder = New Text.StringBuilder
        If Adep IsNot Nothing Then
            Try
                SegConTxt.AppendFormat("{0}, ", Adep.Id)
            Catch
            End Try
        End If
        For Each Seg As clsAutoRouteSegment In RouteStart
            If Seg IsNot Nothing Then
                Try
                    SegConTxt.AppendFormat("{0}, ", Seg.ToPoint.Identifier)
                Catch
                End Try
            End If
        Next
        For Each Seg As clsAutoRouteSegment In RouteSegments
            If Seg IsNot Nothing Then
                Try
                    SegConTxt.AppendFormat("{0}, ", Seg.ToPoint.Identifier)
                Catch
                End Try
            End If
        Next

        ' Guards the trim of the final separator so a route with nothing appended yields an empty
        ' string instead of a failing Remove.
        If SegConTxt.Length >= 2 Then
            SegConTxt.Remove(SegConTxt.Length - 2, 2)
        End If

        Return SegConTxt.ToString
    End Function

#Region "Disposable"

    Public Sub Dispose() Implements IDisposable.Dispose
        ' After Dispose both lists are Nothing, so CalculateDistance, AddSegment, GetLastSegment,
        ' Clone and ToString all throw NullReferenceException; the route must not be used again.
        RouteSegments = Nothing
        RouteStart = Nothing
    End Sub

#End Region

End Class
