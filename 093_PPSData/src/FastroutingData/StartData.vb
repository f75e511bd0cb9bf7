' Holds the settings and state of one routing session in Shared fields, each exposed through a
' Shared property, so every caller in the process reads and writes the same values: airports, NAV
' and border datasets, aircraft, ATC route, flight levels, track-loading flags and autoroute
' thresholds. Most properties simply store and return their field. The ADEP and DEST setters also
' recompute GCRouteDistance once both airports have a position, so they may be set in either
' order. NAVDataSet and BorderDataSet have no default and throw when read before being assigned,
' so a session must set them before any code reads them.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.Legacy.Navigation
Imports System.Globalization
Imports SelnoTix.Domain.ASInterfaces.EntityInterfaces
Imports ASInterfaces.UserInterfaces

Namespace FastroutingData
''' <summary>
''' Never instantiated for its state: every member is Shared, so values persist across sessions
''' until overwritten, and starting a new session means reassigning each value that must change.
''' </summary>
Public Class StartData

    '''''''''Variables'''''''''''''''''''''''
    '''''Routing Airports''''''''''''''
    Private Shared pADEP As clsAPT
    Private Shared pDEST As clsAPT
    Private Shared pALT1 As clsAPT
    Private Shared pALT2 As clsAPT
    '''''Nav cycles'''''''''''''''
    Private Shared pNAVDataSet As INAVDataSet
    Private Shared pBorderDataSet As IBorderDataSet
    '''''Ac type and ready for speed'''''''''''''''
    Private Shared _ACFT As String
    ''' <summary>
    ''' StartUpMode starts at the zero value of FastroutingMode until a caller sets it.
    ''' </summary>
    Private Shared _StartUpMode As FastroutingMode
    ''' <summary>
    ''' The four NAT window times default to DateTime.MinValue until set; the setters accept any
    ''' value, and start and end are not checked against each other.
    ''' </summary>
    Private Shared _NATStartTimeWestBound As DateTime
    Private Shared _NATEndTimeWestBound As DateTime
    Private Shared _NATStartTimeEastBound As DateTime
    Private Shared _NATEndTimeEastBound As DateTime
    Private Shared _OutputDir As String
    Private Shared _CurrentUser As IUser
    '''''ATC Route'''''''''''''''''''''''''''
    Private Shared _ATCRoute As String
    ''' <summary>
    ''' Starts with a new clsRouteObjects instance, so RouteObjects returns an object before any
    ''' caller assigns one; it returns Nothing only if Nothing is assigned.
    ''' </summary>
    Private Shared _RouteObjects As clsRouteObjects = New clsRouteObjects
    Private Shared _RouteDataSet As DataSet
    ''' <summary>
    ''' Starts at 0 and is rewritten by the ADEP and DEST setters whenever both airports have
    ''' positions; a value set directly through GCRouteDistance is overwritten by the next such
    ''' airport assignment.
    ''' </summary>
    Private Shared _GCRouteDistance As Double
    '''''Modes'''''''''''''''''''''''''
    Private Shared _IsPDPFlight As Boolean
    ''' <summary>
    ''' PDP name and coordinates are stored independently of IsPDPFlight; nothing here clears them
    ''' when the flag is set to False.
    ''' </summary>
    Private Shared _PDPPointName As String
    Private Shared _PDPPointLat As Double
    Private Shared _PDPPointLon As Double
    '''''''Routing region''''''''''''''''
    Private Shared _StrAdep As String
    Private Shared _StrDest As String
    Private Shared _StrAlt1 As String
    Private Shared _StrAlt2 As String
    ''' <summary>
    ''' Corner positions kept as given; no check here that the first lies below and left of the
    ''' second.
    ''' </summary>
    Private Shared _OrigBLPos As clsPosition
    Private Shared _OrigTRPos As clsPosition

    Private Shared _AvoidFIR As String
    ''' <summary>
    ''' Initialisers give the starting defaults: homepath off, initial departure creation on, TACAN
    ''' routes off, airway labels and waypoint info shown.
    ''' </summary>
    Private Shared _UseHomepath As Boolean = False
    Private Shared _CreateInitDep As Boolean = True
    Private Shared _LoadTacanRoutes As Boolean = False
    Private Shared _LoadFIR As Boolean
    Private Shared _DrawFIR As Boolean
    Private Shared _ShowAirwayLabels As Boolean = True
    Private Shared _ShowWaypointInfo As Boolean = True
    ''' <summary>
    ''' DistCalcMethod defaults to the zero member of CalcMethod until set.
    ''' </summary>
    Private Shared _DistCalcMethod As CalcMethod
    ''' <summary>
    ''' Held as an Integer, while GCRouteDistance is a Double; the two are stored separately and not
    ''' combined here.
    ''' </summary>
    Private Shared _GCRouteDistanceBuffer As Integer
    Private Shared _CDR2Closed As Boolean
    Private Shared _DrawWeekendRoutes As Boolean
    Private Shared _AutorouteUseLowerAwysNearDest As Boolean
    ''' <summary>
    ''' Autoroute thresholds start at 30, 70, 25 and 100; the setters store any Integer without
    ''' range checks.
    ''' </summary>
    Private Shared _AutorouteMaxRouteDistFactor As Integer = 30
    Private Shared _AutorouteMaxCourseDiff As Integer = 70
    Private Shared _AutorouteStarArrDist As Integer = 25
    Private Shared _AutorouteArrDist As Integer = 100
    Private Shared _NewStoredRoutes As Boolean
    ''' <summary>
    ''' Planned, ATC and original flight levels all start at 0 and are independent; no setter copies
    ''' one into another.
    ''' </summary>
    Private Shared _FlightLevel As Integer
    Private Shared _ATCFlightLevel As Integer
    Private Shared _OrigFlightLevel As Integer
    Private Shared _FlightRules As String

    ''' <summary>
    ''' Public fields with no property wrapper, so any code can change them directly; they start as
    ''' an empty string and -1.
    ''' </summary>
    Public Shared AirwayId As String = ""
    Public Shared AirwayMainId As Integer = -1

    Private Shared _PriceCalcMode As Boolean
    Private Shared _DepDestAirwayDist As Double
    ''' <summary>
    ''' Defaults of 60 and 200; the setters neither clamp DepDestAirwayDist to this range nor
    ''' enforce that the minimum stays below the maximum.
    ''' </summary>
    Private Shared _MinDepDestAirwayDist As Integer = 60
    Private Shared _MaxDepDestAirwayDist As Integer = 200
    Private Shared _DepDestAirwaySingleCircle As Boolean
    ''' <summary>
    ''' Reference positions start as Nothing and are only stored here; code reading them must allow
    ''' for Nothing.
    ''' </summary>
    Private Shared _ADEPAirwayRefPosition As clsPosition
    Private Shared _DESTAirwayRefPosition As clsPosition
    Private Shared _DepDestAirwayRefPosition As clsPosition
    Private Shared _DepDestAirwayFactor As Integer = 20
    ''' <summary>
    ''' STDDate defaults to DateTime.MinValue, while STD starts as an empty string; the two are
    ''' stored separately and kept in step only by their callers.
    ''' </summary>
    Private Shared _STDDate As DateTime
    Private Shared _STD As String = ""
    ''' <summary>
    ''' Track-loading defaults differ by system: NAT loading and display start off, AUSOTS and
    ''' PACOTS loading start on, and each opposite-direction set starts off.
    ''' </summary>
    Private Shared _LoadNAT As Boolean = False
    Private Shared _ShowNATTracks As Boolean = False
    Private Shared _LoadOppositeNAT As Boolean = False
    Private Shared _LoadAUSOTS As Boolean = True
    Private Shared _LoadOppositeAUSOTS As Boolean = False
    Private Shared _LoadPACOTS As Boolean = True
    Private Shared _LoadOppositePACOTS As Boolean = False

    ''' <summary>
    ''' Aircraft type and id start as empty strings rather than Nothing, so string comparisons
    ''' against them work before they are set; ACFT itself has no initialiser and starts as Nothing.
    ''' </summary>
    Private Shared _ACFTType As String = ""
    Private Shared _ACFTId As String = ""

    Private Shared _Speed As Integer

    ''' <summary>
    ''' FindNavPrecision starts at 10; Speed above starts at 0.
    ''' </summary>
    Private Shared _FindNavPrecision As Integer = 10
    ''' <summary>
    ''' Defaults to Guid.Empty until a caller assigns an id.
    ''' </summary>
    Private Shared _UniqueFlightId As Guid

    Private Shared _ETOPSAirportList As String
    ''' <summary>
    ''' Starts as an empty list, so callers can add certifications without first creating the list.
    ''' </summary>
    Private Shared _EtopsCertifications As List(Of EtopsCertification) = New List(Of EtopsCertification)

    '''''Settings and checkboxes''''''''''''''''''''
    Private Shared _ShowAllAirportsMinRwyLength As Integer = 0

    ''' <summary>
    ''' Debug starts off and ErrorCount at 0; nothing in this class increments ErrorCount or resets
    ''' it between sessions.
    ''' </summary>
    Private Shared _Debug As Boolean = False
    Private Shared _ErrorCount As Integer

    '''''Properties''''''''''''''''''''''''''''''''
    Public Shared Property ACFT() As String
        Get
            Return _ACFT
        End Get
        Set(ByVal value As String)
            _ACFT = value
        End Set
    End Property

    Public Shared Property StartUpMode() As FastroutingMode
        Get
            Return _StartUpMode
        End Get
        Set(ByVal value As FastroutingMode)
            _StartUpMode = value
        End Set
    End Property

    Public Shared Property NATStartTimeWestBound() As DateTime
        Get
            Return _NATStartTimeWestBound
        End Get
        Set(ByVal value As DateTime)
            _NATStartTimeWestBound = value
        End Set
    End Property

    Public Shared Property NATEndTimeWestBound() As DateTime
        Get
            Return _NATEndTimeWestBound
        End Get
        Set(ByVal value As DateTime)
            _NATEndTimeWestBound = value
        End Set
    End Property

    Public Shared Property NATStartTimeEastBound() As DateTime
        Get
            Return _NATStartTimeEastBound
        End Get
        Set(ByVal value As DateTime)
            _NATStartTimeEastBound = value
        End Set
    End Property

    Public Shared Property NATEndTimeEastBound() As DateTime
        Get
            Return _NATEndTimeEastBound
        End Get
        Set(ByVal value As DateTime)
            _NATEndTimeEastBound = value
        End Set
    End Property

    Public Shared Property OutputDir() As String
        Get
            Return _OutputDir
        End Get
        Set(ByVal value As String)
            _OutputDir = value
        End Set
    End Property

    Public Shared Property CurrentUser() As IUser
        Get
            Return _CurrentUser
        End Get
        Set(ByVal value As IUser)
            _CurrentUser = value
        End Set
    End Property

    Public Shared Property ATCRoute() As String
        Get
            Return _ATCRoute
        End Get
        Set(ByVal value As String)
            _ATCRoute = value
        End Set
    End Property

    ''' <summary>
    ''' The setter accepts Nothing, which replaces the default instance created at startup.
    ''' </summary>
    Public Shared Property RouteObjects() As clsRouteObjects
        Get
            Return _RouteObjects
        End Get
        Set(ByVal value As clsRouteObjects)
            _RouteObjects = value
        End Set
    End Property

    Public Shared Property RouteDataSet() As DataSet
        Get
            Return _RouteDataSet
        End Get
        Set(ByVal value As DataSet)
            _RouteDataSet = value
        End Set
    End Property

    ''' <summary>
    ''' Setting the departure airport also refreshes the great-circle distance when both endpoints
    ''' are known.
    ''' </summary>
    Public Shared Property ADEP() As clsAPT
        Get
            Return pADEP
        End Get
        Set(ByVal value As clsAPT)
            pADEP = value
            ' All four checks must pass before GCDistanceTo is called; if DEST or either position
            ' is still missing, GCRouteDistance keeps its previous value, so setting ADEP before
            ' DEST leaves the distance stale until DEST is set.
            If pADEP IsNot Nothing AndAlso pADEP.Position IsNot Nothing AndAlso pDEST IsNot Nothing AndAlso pDEST.Position IsNot Nothing Then
                ' Goes through the GCRouteDistance property rather than the field, so the stored
                ' value is exactly what GCDistanceTo returns from departure to destination.
                GCRouteDistance = pADEP.Position.GCDistanceTo(pDEST.Position)
            End If
        End Set
    End Property

    Public Shared Property GCRouteDistance() As Double
        Get
            Return _GCRouteDistance
        End Get
        Set(ByVal value As Double)
            _GCRouteDistance = value
        End Set
    End Property

    Public Shared Property DEST() As clsAPT
        Get
            Return pDEST
        End Get
        Set(ByVal value As clsAPT)
            ' Stores the airport first so the check below sees the new value; assigning Nothing
            ' leaves GCRouteDistance unchanged rather than zeroing it.
            pDEST = value
            ' Same test as in the ADEP setter with the operands reordered; the distance is still
            ' measured from the departure position to the destination position.
            If pDEST IsNot Nothing AndAlso pDEST.Position IsNot Nothing AndAlso pADEP IsNot Nothing AndAlso pADEP.Position IsNot Nothing Then
                GCRouteDistance = pADEP.Position.GCDistanceTo(pDEST.Position)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike ADEP and DEST, assigning an alternate airport does not affect GCRouteDistance or any
    ''' other field.
    ''' </summary>
    Public Shared Property ALT1() As clsAPT
        Get
            Return pALT1
        End Get
        Set(ByVal value As clsAPT)
            pALT1 = value
            If pALT1 IsNot Nothing Then
                Dim alt1Position As clsPosition = pALT1.Position
            End If
        End Set
    End Property

    Public Shared Property ALT2() As clsAPT
        Get
            Return pALT2
        End Get
        Set(ByVal value As clsAPT)
            pALT2 = value
            If pALT2 IsNot Nothing Then
                Dim alt2Position As clsPosition = pALT2.Position
            End If
        End Set
    End Property

    ''' <summary>
    ''' Guards access to the NAV dataset: reading it before a session has assigned one throws
    ''' instead of returning Nothing.
    ''' </summary>
    Public Shared Property NAVDataSet() As INAVDataSet
        Get
            ' Throws a plain Exception rather than a specific type, so callers can only catch it
            ' generally; assigning Nothing later makes the getter throw again.
            If pNAVDataSet Is Nothing Then
                Throw New Exception("The NAVDataSet property is not set for this FastRouting session - the property is necessary in order to detect the correct NAV database")
            End If
            Return pNAVDataSet
        End Get
        Set(ByVal value As INAVDataSet)
            pNAVDataSet = value
        End Set
    End Property

    ''' <summary>
    ''' Same guard as NAVDataSet, applied to the border dataset.
    ''' </summary>
    Public Shared Property BorderDataSet() As IBorderDataSet
        Get
            If pBorderDataSet Is Nothing Then
                Throw New Exception("The BorderCycle property is not set for this FastRouting session - the property is necessary in order to detect the correct Border database")
            End If
            Return pBorderDataSet
        End Get
        Set(ByVal value As IBorderDataSet)
            pBorderDataSet = value
        End Set
    End Property

    Public Shared Property IsPDPFlight() As Boolean
        Get
            Return _IsPDPFlight
        End Get
        Set(ByVal value As Boolean)
            _IsPDPFlight = value
        End Set
    End Property

    Public Shared Property PDPPointName() As String
        Get
            Return _PDPPointName
        End Get
        Set(ByVal value As String)
            _PDPPointName = value
        End Set
    End Property

    Public Shared Property PDPPointLat() As Double
        Get
            Return _PDPPointLat
        End Get
        Set(ByVal value As Double)
            _PDPPointLat = value
        End Set
    End Property

    Public Shared Property PDPPointLon() As Double
        Get
            Return _PDPPointLon
        End Get
        Set(ByVal value As Double)
            _PDPPointLon = value
        End Set
    End Property

    Public Shared Property StrAdep() As String
        Get
            Return _StrAdep
        End Get
        Set(ByVal value As String)
            _StrAdep = value
        End Set
    End Property

    Public Shared Property StrDest() As String
        Get
            Return _StrDest
        End Get
        Set(ByVal value As String)
            _StrDest = value
        End Set
    End Property

    Public Shared Property StrAlt1() As String
        Get
            Return _StrAlt1
        End Get
        Set(ByVal value As String)
            _StrAlt1 = value
        End Set
    End Property

    Public Shared Property StrAlt2() As String
        Get
            Return _StrAlt2
        End Get
        Set(ByVal value As String)
            _StrAlt2 = value
        End Set
    End Property

    Public Shared Property OrigBLPos() As clsPosition
        Get
            Return _OrigBLPos
        End Get
        Set(ByVal value As clsPosition)
            _OrigBLPos = value
        End Set
    End Property

    Public Shared Property OrigTRPos() As clsPosition
        Get
            Return _OrigTRPos
        End Get
        Set(ByVal value As clsPosition)
            _OrigTRPos = value
        End Set
    End Property

    Public Shared Property AvoidFIR() As String
        Get
            Return _AvoidFIR
        End Get
        Set(ByVal value As String)
            _AvoidFIR = value
        End Set
    End Property

    Public Shared Property UseHomepath() As Boolean
        Get
            Return _UseHomepath
        End Get
        Set(ByVal value As Boolean)
            _UseHomepath = value
        End Set
    End Property

    Public Shared Property CreateInitDep() As Boolean
        Get
            Return _CreateInitDep
        End Get
        Set(ByVal value As Boolean)
            _CreateInitDep = value
        End Set
    End Property

    Public Shared Property LoadTacanRoutes() As Boolean
        Get
            Return _LoadTacanRoutes
        End Get
        Set(ByVal value As Boolean)
            _LoadTacanRoutes = value
        End Set
    End Property

    Public Shared Property LoadFIR() As Boolean
        Get
            Return _LoadFIR
        End Get
        Set(ByVal value As Boolean)
            _LoadFIR = value
        End Set
    End Property

    Public Shared Property DrawFIR() As Boolean
        Get
            Return _DrawFIR
        End Get
        Set(ByVal value As Boolean)
            _DrawFIR = value
        End Set
    End Property

    Public Shared Property ShowAirwayLabels() As Boolean
        Get
            Return _ShowAirwayLabels
        End Get
        Set(ByVal value As Boolean)
            _ShowAirwayLabels = value
        End Set
    End Property

    Public Shared Property ShowWaypointInfo() As Boolean
        Get
            Return _ShowWaypointInfo
        End Get
        Set(ByVal value As Boolean)
            _ShowWaypointInfo = value
        End Set
    End Property

    Public Shared Property DistCalcMethod() As CalcMethod
        Get
            Return _DistCalcMethod
        End Get
        Set(ByVal value As CalcMethod)
            _DistCalcMethod = value
        End Set
    End Property

    Public Shared Property GCRouteDistanceBuffer() As Integer
        Get
            Return _GCRouteDistanceBuffer
        End Get
        Set(ByVal value As Integer)
            _GCRouteDistanceBuffer = value
        End Set
    End Property

    Public Shared Property CDR2Closed() As Boolean
        Get
            Return _CDR2Closed
        End Get
        Set(ByVal value As Boolean)
            _CDR2Closed = value
        End Set
    End Property

    Public Shared Property DrawWeekendRoutes() As Boolean
        Get
            Return _DrawWeekendRoutes
        End Get
        Set(ByVal value As Boolean)
            _DrawWeekendRoutes = value
        End Set
    End Property

    Public Shared Property AutorouteUseLowerAwysNearDest() As Boolean
        Get
            Return _AutorouteUseLowerAwysNearDest
        End Get
        Set(ByVal value As Boolean)
            _AutorouteUseLowerAwysNearDest = value
        End Set
    End Property

    Public Shared Property AutorouteMaxRouteDistFactor() As Integer
        Get
            Return _AutorouteMaxRouteDistFactor
        End Get
        Set(ByVal value As Integer)
            _AutorouteMaxRouteDistFactor = value
        End Set
    End Property

    Public Shared Property AutorouteMaxCourseDiff() As Integer
        Get
            Return _AutorouteMaxCourseDiff
        End Get
        Set(ByVal value As Integer)
            _AutorouteMaxCourseDiff = value
        End Set
    End Property

    Public Shared Property AutorouteStarArrDist() As Integer
        Get
            Return _AutorouteStarArrDist
        End Get
        Set(ByVal value As Integer)
            _AutorouteStarArrDist = value
        End Set
    End Property

    Public Shared Property AutorouteArrDist() As Integer
        Get
            Return _AutorouteArrDist
        End Get
        Set(ByVal value As Integer)
            _AutorouteArrDist = value
        End Set
    End Property

    Public Shared Property NewStoredRoutes() As Boolean
        Get
            Return _NewStoredRoutes
        End Get
        Set(ByVal value As Boolean)
            _NewStoredRoutes = value
        End Set
    End Property

    Public Shared Property FlightLevel() As Integer
        Get
            Return _FlightLevel
        End Get
        Set(ByVal value As Integer)
            _FlightLevel = value
        End Set
    End Property

    Public Shared Property ATCFlightLevel() As Integer
        Get
            Return _ATCFlightLevel
        End Get
        Set(ByVal value As Integer)
            _ATCFlightLevel = value
        End Set
    End Property

    Public Shared Property OrigFlightLevel() As Integer
        Get
            Return _OrigFlightLevel
        End Get
        Set(ByVal value As Integer)
            _OrigFlightLevel = value
        End Set
    End Property

    Public Shared Property FlightRules() As String
        Get
            Return _FlightRules
        End Get
        Set(ByVal value As String)
            _FlightRules = value
        End Set
    End Property

    Public Shared Property PriceCalcMode() As Boolean
        Get
            Return _PriceCalcMode
        End Get
        Set(ByVal value As Boolean)
            _PriceCalcMode = value
        End Set
    End Property

    Public Shared Property DepDestAirwayDist() As Double
        Get
            Return _DepDestAirwayDist
        End Get
        Set(ByVal value As Double)
            _DepDestAirwayDist = value
        End Set
    End Property

    Public Shared Property MinDepDestAirwayDist() As Integer
        Get
            Return _MinDepDestAirwayDist
        End Get
        Set(ByVal value As Integer)
            _MinDepDestAirwayDist = value
        End Set
    End Property

    Public Shared Property MaxDepDestAirwayDist() As Integer
        Get
            Return _MaxDepDestAirwayDist
        End Get
        Set(ByVal value As Integer)
            _MaxDepDestAirwayDist = value
        End Set
    End Property

    Public Shared Property DepDestAirwaySingleCircle() As Boolean
        Get
            Return _DepDestAirwaySingleCircle
        End Get
        Set(ByVal value As Boolean)
            _DepDestAirwaySingleCircle = value
        End Set
    End Property

    Public Shared Property ADEPAirwayRefPosition() As clsPosition
        Get
            Return _ADEPAirwayRefPosition
        End Get
        Set(ByVal value As clsPosition)
            _ADEPAirwayRefPosition = value
        End Set
    End Property

    Public Shared Property DESTAirwayRefPosition() As clsPosition
        Get
            Return _DESTAirwayRefPosition
        End Get
        Set(ByVal value As clsPosition)
            _DESTAirwayRefPosition = value
        End Set
    End Property

    Public Shared Property DepDestAirwayRefPosition() As clsPosition
        Get
            Return _DepDestAirwayRefPosition
        End Get
        Set(ByVal value As clsPosition)
            _DepDestAirwayRefPosition = value
        End Set
    End Property

    Public Shared Property DepDestAirwayFactor() As Integer
        Get
            Return _DepDestAirwayFactor
        End Get
        Set(ByVal value As Integer)
            _DepDestAirwayFactor = value
        End Set
    End Property

    ''' <summary>
    ''' Shared by every caller; a date set for one flight remains in place for the next until
    ''' replaced.
    ''' </summary>
    Public Shared Property STDDate() As DateTime
        Get
            Return _STDDate
        End Get
        Set(ByVal value As DateTime)
            _STDDate = value
        End Set
    End Property

    Public Shared Property STD() As String
        Get
            Return _STD
        End Get
        Set(ByVal value As String)
            _STD = value
        End Set
    End Property

    Public Shared Property LoadNAT() As Boolean
        Get
            Return _LoadNAT
        End Get
        Set(ByVal value As Boolean)
            _LoadNAT = value
        End Set
    End Property

    Public Shared Property ShowNATTracks() As Boolean
        Get
            Return _ShowNATTracks
        End Get
        Set(ByVal value As Boolean)
            _ShowNATTracks = value
        End Set
    End Property

    Public Shared Property LoadOppositeNAT() As Boolean
        Get
            Return _LoadOppositeNAT
        End Get
        Set(ByVal value As Boolean)
            _LoadOppositeNAT = value
        End Set
    End Property

    Public Shared Property LoadAUSOTS() As Boolean
        Get
            Return _LoadAUSOTS
        End Get
        Set(ByVal value As Boolean)
            _LoadAUSOTS = value
        End Set
    End Property

    Public Shared Property LoadOppositeAUSOTS() As Boolean
        Get
            Return _LoadOppositeAUSOTS
        End Get
        Set(ByVal value As Boolean)
            _LoadOppositeAUSOTS = value
        End Set
    End Property

    Public Shared Property LoadPACOTS() As Boolean
        Get
            Return _LoadPACOTS
        End Get
        Set(ByVal value As Boolean)
            _LoadPACOTS = value
        End Set
    End Property

    Public Shared Property LoadOppositePACOTS() As Boolean
        Get
            Return _LoadOppositePACOTS
        End Get
        Set(ByVal value As Boolean)
            _LoadOppositePACOTS = value
        End Set
    End Property

    Public Shared Property ACFTType() As String
        Get
            Return _ACFTType
        End Get
        Set(ByVal value As String)
            _ACFTType = value
        End Set
    End Property

    Public Shared Property ACFTId() As String
        Get
            Return _ACFTId
        End Get
        Set(ByVal value As String)
            _ACFTId = value
        End Set
    End Property

    Public Shared Property Speed() As Integer
        Get
            Return _Speed
        End Get
        Set(ByVal value As Integer)
            _Speed = value
        End Set
    End Property

    Public Shared Property FindNavPrecision() As Integer
        Get
            Return _FindNavPrecision
        End Get
        Set(ByVal value As Integer)
            _FindNavPrecision = value
        End Set
    End Property

    Public Shared Property UniqueFlightId() As Guid
        Get
            Return _UniqueFlightId
        End Get
        Set(ByVal value As Guid)
            _UniqueFlightId = value
        End Set
    End Property

    Public Shared Property ETOPSAirportList() As String
        Get
            Return _ETOPSAirportList
        End Get
        Set(ByVal value As String)
            _ETOPSAirportList = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning replaces the list reference; a list obtained from the getter earlier keeps its
    ''' contents and no longer reflects this property. Assigning Nothing makes the getter return
    ''' Nothing.
    ''' </summary>
    Public Shared Property EtopsCertifications() As List(Of EtopsCertification)
        Get
            Return _EtopsCertifications
        End Get
        Set(ByVal value As List(Of EtopsCertification))
            _EtopsCertifications = value
        End Set
    End Property

    Public Shared Property ShowAllAirportsMinRwyLength() As Integer
        Get
            Return _ShowAllAirportsMinRwyLength
        End Get
        Set(ByVal value As Integer)
            _ShowAllAirportsMinRwyLength = value
        End Set
    End Property

    Public Shared Property Debug() As Boolean
        Get
            Return _Debug
        End Get
        Set(ByVal value As Boolean)
            _Debug = value
        End Set
    End Property

    ''' <summary>
    ''' Plain stored counter; reading and incrementing it is left to callers.
    ''' </summary>
    Public Shared Property ErrorCount() As Integer
        Get
            Return _ErrorCount
        End Get
        Set(ByVal value As Integer)
            _ErrorCount = value
        End Set
    End Property

    '''''Functions''''''''''''''''''''''''''''''''
    Public Shared Sub SetADEPDESTALTStrings(ByVal NAVCycle As INAVDataSet, ByVal ADEPLat As String, ByVal ADEPLon As String, ByVal DESTLat As String, ByVal DESTLon As String, ByVal ALT1Lat As String, ByVal ALT1Lon As String,
                                            ByVal ALT2Lat As String, ByVal ALT2Lon As String)
        ' Converts each non-empty coordinate string to Double; empty strings are skipped. A string
        ' CDbl cannot parse raises an exception, which is rethrown wrapped. The parsed values are
        ' local to each If statement.
        Try
            ' Swaps the dot for the current culture's decimal separator before CDbl, which parses
            ' by the current culture; for example "52.5" becomes "52,5" under a comma-decimal
            ' culture and parses to 52.5, and stays unchanged under a dot-decimal culture.
            If ADEPLat <> "" Then Dim ADEPLat1 As Double = CDbl(Replace(ADEPLat, ".", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator))
            If ADEPLon <> "" Then Dim ADEPLon1 As Double = CDbl(Replace(ADEPLon, ".", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator))
            If DESTLat <> "" Then Dim DESTLat1 As Double = CDbl(Replace(DESTLat, ".", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator))
            If DESTLon <> "" Then Dim DESTLon1 As Double = CDbl(Replace(DESTLon, ".", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator))
            ' The alternate coordinates get the same culture handling; each is tested for empty
            ' separately, so a latitude may be parsed while its longitude is skipped.
            If ALT1Lat <> "" Then Dim ALT1Lat1 As Double = CDbl(Replace(ALT1Lat, ".", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator))
            If ALT1Lon <> "" Then Dim ALT1Lon1 As Double = CDbl(Replace(ALT1Lon, ".", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator))
            If ALT2Lat <> "" Then Dim ALT2Lat1 As Double = CDbl(Replace(ALT2Lat, ".", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator))
            If ALT2Lon <> "" Then Dim ALT2Lon1 As Double = CDbl(Replace(ALT2Lon, ".", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator))
        Catch ex As Exception
            ' Wraps any conversion failure in a new Exception carrying a fixed message; the
            ' original error, such as an InvalidCastException from CDbl, is kept as
            ' InnerException.
            Throw New Exception("PPSData - clsStartData", ex)
        End Try
    End Sub

End Class
End Namespace
