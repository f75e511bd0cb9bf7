' Builds a flight route between the departure and destination airports in a clsAutorouteStartData.
' Navigation data is loaded through an AutorouteNAVDataHelper and turned into autoroute segments,
' which a PathCalculator builds into an optimizer network and then solves. The constructor runs
' Initialize once; WebAutoRoute then calls SimpleAutoroute, which runs Initialize again before
' Autoroute does the load, segment, network and solution steps in that order. If the first attempt
' gives no complete route, a second attempt adds a departure point and short direct segments, and
' a found route becomes ATCRoute text with pseudo waypoints optionally swapped for lat/lon
' strings. Every step reads and mutates the one shared start data object, and progress goes out
' through the Autoroute_Action event and log4net debug output.
Imports System.Reflection
Imports SelnoTix.BusinessLogic.PathCalculator
Imports SelnoTix.Legacy.AutorouteClasses
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.Legacy.NetTopologySuiteExtensions
Imports SelnoTix.NavigationDatabase.Entity
Imports SelnoTix.NavigationDatabase.Interfaces
Imports SelnoTix.NavigationDataHelpers
Imports SelnoTix.NavigationDataHelpers.Autoroute
Imports SelnoTix.NavigationDataManager
Imports SelnoTix.NavItems
Imports SelnoTixUtils
Imports log4net
Imports Microsoft.SqlServer.Types
Imports System.Text.RegularExpressions

Public Class WebAutoRouteGenerator
    ''' <summary>
    ''' Replaced by a new instance on every Initialize call, so each SimpleAutoroute run builds its
    ''' network and solution on a fresh calculator.
    ''' </summary>
    Public PathCalculator As PathCalculator
    ''' <summary>
    ''' Set inside Initialize, not in the constructor; until then DebugOutputToLog reads it as
    ''' Nothing and returns False, so logging through Writelog stays off.
    ''' </summary>
    Public AutorouteStartData As clsAutorouteStartData
    ''' <summary>
    ''' Text form of the last complete route found by WebAutoRoute, with the departure airport id
    ''' removed and pseudo waypoints handled by ReplacePseudoWaypoints.
    ''' </summary>
    Public ATCRoute As String
    ''' <summary>
    ''' Result of the latest SimpleAutoroute call; WebAutoRoute always leaves it non-Nothing,
    ''' replacing a Nothing result with an empty route carrying an error text.
    ''' </summary>
    Private Route As clsRoute
    ''' <summary>
    ''' Created lazily by AddRouteToRoutes; every WebAutoRoute call appends its final Route here,
    ''' failed ones included.
    ''' </summary>
    Private Routes As List(Of clsRoute)
    ''' <summary>
    ''' Cleared by Initialize and by the retry in WebAutoRoute; after WebAutoRoute it holds the
    ''' route's error text only when both attempts failed.
    ''' </summary>
    Public ErrorString As String
    ''' <summary>
    ''' Progress messages; Initialize subscribes this class's own logging handler when debug output
    ''' is on, so the messages also reach the log.
    ''' </summary>
    Public Event Autoroute_Action(strAction As String)
    Public Event Autoroute_RouteFound(Route As clsRoute)
    ''' <summary>
    ''' Backing field for DebugSegmentIdentifierMatch; when non-empty, CreateAutoRouteSegments logs
    ''' the segments whose end point identifiers equal it.
    ''' </summary>
    Private _DebugSegmentIdentifierMatch As String
    Protected Property AutorouteNAVDataHelperInstance As AutorouteNAVDataHelper

    Public Sub New(autorouteStartData As clsAutorouteStartData)
        ' The AutorouteStartData field has not been assigned yet at this point, so
        ' DebugOutputToLog returns False and this sets RaiseActionEvents to False.
        AutorouteShared.RaiseActionEvents = DebugOutputToLog

        AutorouteNAVDataHelperInstance = New AutorouteNAVDataHelper(autorouteStartData.NavDatabaseConnectionString)
        AutorouteNAVDataHelperInstance.AutorouteStartData = autorouteStartData
        ' Removing before adding keeps exactly one subscription, so each helper action is logged
        ' once however often this wiring runs.
        RemoveHandler AutorouteNAVDataHelperInstance.Autoroute_Action, AddressOf AutorouteNAVDataHelperInstance_Autoroute_Action
        AddHandler AutorouteNAVDataHelperInstance.Autoroute_Action, AddressOf AutorouteNAVDataHelperInstance_Autoroute_Action

        ' Writes nothing, because DebugOutputToLog is still False until Initialize assigns the
        ' start data field.
        Writelog("AutorouteGenerator - Initializing")
        Initialize(autorouteStartData)
    End Sub

    Private Sub AutorouteNAVDataHelperInstance_Autoroute_Action(action As String)
        Writelog(action)
    End Sub

    ''' <summary>
    ''' True only when start data is present and its Debug flag is set; Writelog(String) and several
    ''' event subscriptions depend on it.
    ''' </summary>
    Private ReadOnly Property DebugOutputToLog() As Boolean
        Get
            If AutorouteStartData IsNot Nothing Then
                Return AutorouteStartData.Debug
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' The optional start data only adds its GuidString as a prefix, so lines from different runs
    ''' can be told apart; any exception while logging is swallowed so logging can never stop a
    ''' route calculation.
    ''' </summary>
    Private Sub Writelog(LogText As String, Optional AutorouteStartData As clsAutorouteStartDataBaseClass = Nothing)
        Try
            If DebugOutputToLog Then
                If AutorouteStartData IsNot Nothing Then LogText = AutorouteStartData.GuidString & " - " & LogText
                LogManager.GetLogger(GetType(WebAutoRouteGenerator)).Debug(LogText)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Dumps every public property and field of the start data at debug level, whatever
    ''' DebugOutputToLog says; whether it appears depends only on the log4net level.
    ''' </summary>
    Private Sub Writelog(AutorouteStartData As clsAutorouteStartData)
        Try
            LogManager.GetLogger(GetType(WebAutoRouteGenerator)).Debug("*************************Start AutorouteStartData***********************")
            Dim dict = DictionaryFromType(AutorouteStartData)
            For Each kvp As KeyValuePair(Of String, Object) In dict
                LogManager.GetLogger(GetType(WebAutoRouteGenerator)).DebugFormat("Property name: {0} - value: {1}", kvp.Key, GetValueAsString(kvp.Value))
            Next
            LogManager.GetLogger(GetType(WebAutoRouteGenerator)).Debug("*************************End AutorouteStartData***********************")
        Catch ex As Exception
            LogManager.GetLogger(GetType(WebAutoRouteGenerator)).DebugFormat("Error getting properties for the AutorouteStartData Object: {0} - ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Renders a value for the property dump, using the runtime type name to shorten collections
    ''' and airports. Count and Id are late-bound, so any type matching these prefixes must expose
    ''' them. Example: a List(Of String) with 3 items gives "List with: 3 elements".
    ''' </summary>
    Private Function GetValueAsString(value As Object) As String
        If value Is Nothing Then
            Return "Nothing"
        ElseIf value.[GetType]().ToString().StartsWith("System.Collections.Generic.List") Then
            Return "List with: " & value.Count & " elements"
        ElseIf value.[GetType]().ToString().StartsWith("System.Collections.Generic.Dictionary") Then
            Return "Dictionary with: " & value.Count & " elements"
        ElseIf value.[GetType]().ToString().StartsWith("SelnoTix.Legacy.NAVItems.clsAPT") Then
            Return "Airport: " & value.Id
        End If
        Return value.ToString()
    End Function

    ''' <summary>
    ''' Collects public instance property values first, then public field values, keyed by member
    ''' name. Nothing gives an empty dictionary. A property getter that throws or needs an index
    ''' parameter, or a field whose name repeats an earlier key, raises an exception; it is logged
    ''' and the entries gathered so far are returned.
    ''' </summary>
    Public Shared Function DictionaryFromType(atype As Object) As Dictionary(Of String, Object)
        Dim dict As New Dictionary(Of String, Object)()
        Try
            If atype Is Nothing Then Return dict
            Dim t As Type = atype.[GetType]()
            Dim props As PropertyInfo() = t.GetProperties()
            For Each prp As PropertyInfo In props
                Dim value As Object = prp.GetValue(atype)
                dict.Add(prp.Name, value)
            Next
            Dim fields As FieldInfo() = t.GetFields()
            For Each fld As FieldInfo In fields
                If Not fld.IsPublic Then Continue For
                Dim value As Object = fld.GetValue(atype)
                dict.Add(fld.Name, value)
            Next
        Catch ex As Exception
            LogManager.GetLogger(GetType(WebAutoRouteGenerator)).DebugFormat("Error getting properties for an object: {0}{1}{2}", atype, Environment.NewLine, ex)
        End Try
        Return dict
    End Function

    Public Sub Initialize(autorouteStartData As clsAutorouteStartData)
        Try
            ' Reset here because SimpleAutoroute calls Initialize before every attempt.
            ErrorString = ""
            ' These four lines log only when the start data field was already set by an earlier
            ' Initialize; on the first call from the constructor they write nothing.
            Writelog("*******************************************************************************************************", autorouteStartData)
            Writelog("WebAutoRouteGenerator created", autorouteStartData)
            LogManager.GetLogger(GetType(WebAutoRouteGenerator)).Debug("Initializing WebAutoRouteGenerator")
            Writelog("Me.AutorouteStartData = AutorouteStartData", autorouteStartData)
            ' Must come before later Writelog calls and before the handler wiring below, since
            ' DebugOutputToLog reads this field.
            Me.AutorouteStartData = autorouteStartData
            Writelog("Make FL Lists", autorouteStartData)
            MakeFLLists()
            Writelog("Initializing NAVCycle", autorouteStartData)
            If autorouteStartData.NavDatabaseConnectionString Is Nothing Then Throw New Exception("NAVDatabase connection string is missing in AutorouteStartData")
            Writelog("Creating PathCalculator Instance", autorouteStartData)
            ' Both OTS track forcing flags are passed as False, so routes are never forced onto
            ' those track systems from here.
            PathCalculator = GetPathCalculator(False, False)
            ' Requires ADEP and DEST with positions; a missing one throws here and is rethrown as
            ' a plain Exception.
            Writelog("ADEP.Position: " & autorouteStartData.ADEP.Position.ToString, autorouteStartData)
            Writelog("DEST.Position: " & autorouteStartData.DEST.Position.ToString, autorouteStartData)
            Writelog("Initializing BL/TR Position", autorouteStartData)
            Writelog(autorouteStartData)
            ' Fills OrigBLPos and OrigTRPos only when they are still Nothing, so later Initialize
            ' calls keep the first computed box.
            InitializeBLTRPos(autorouteStartData)
            ' Without an explicit map bounding box the working corners are reset to the computed
            ' original corners on every Initialize, discarding changes made by earlier runs.
            If autorouteStartData.MapBoundingBox.IsEmpty Then
                autorouteStartData.BottomLeftPosition = autorouteStartData.OrigBLPos
                autorouteStartData.TopRightPosition = autorouteStartData.OrigTRPos
            End If
            ' Wires this class's own Autoroute_Action event to the logging handler, with the
            ' remove first so repeated Initialize calls do not stack subscriptions.
            RemoveHandler Autoroute_Action, AddressOf AutorouteNAVDataHelperInstance_Autoroute_Action
            If DebugOutputToLog Then AddHandler Autoroute_Action, AddressOf AutorouteNAVDataHelperInstance_Autoroute_Action
            ' The end point is the ToItem when one is given, otherwise the destination airport;
            ' SetMaxDistance later measures to this EndPosition, so it must be set before
            ' Autoroute runs.
            If autorouteStartData.ToItem Is Nothing Then
                Writelog("Setting EndPointID", autorouteStartData)
                autorouteStartData.EndPointID = autorouteStartData.DEST.Id
                Writelog("Setting EndPointPosition", autorouteStartData)
                autorouteStartData.EndPosition = autorouteStartData.DEST.Position
            Else
                Writelog("Setting EndPointID", autorouteStartData)
                autorouteStartData.EndPointID = autorouteStartData.ToItem.Identifier
                Writelog("Setting EndPointPosition", autorouteStartData)
                autorouteStartData.EndPosition = autorouteStartData.ToItem.Position
            End If
        Catch ex1 As TypeInitializationException
            Throw ex1
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Picks the two positions that span the search area. The departure side is ADEP, unless a
    ''' FromItem lies farther from DEST than ADEP does. Example: ADEP 300 from DEST and FromItem 350
    ''' from DEST means the box is built from FromItem to DEST.
    ''' </summary>
    Private Sub InitializeBLTRPos(autorouteStartData As clsAutorouteStartData)
        Dim PosList As List(Of clsPosition) = AreaBoundsCalculator.GetStartEndPos(autorouteStartData.ADEP.Position, autorouteStartData.DEST.Position)
        If autorouteStartData.FromItem IsNot Nothing AndAlso autorouteStartData.FromItem.Position.GCDistanceTo(autorouteStartData.DEST.Position) > autorouteStartData.ADEP.Position.GCDistanceTo(autorouteStartData.DEST.Position) Then _
            PosList = AreaBoundsCalculator.GetStartEndPos(autorouteStartData.FromItem.Position, autorouteStartData.DEST.Position)

        ' The list returned here is read as bottom-left at index 0 and top-right at index 1.
        PosList = AreaBoundsCalculator.GetBLTRPositions(PosList(0), PosList(1))
        Writelog("AutorouteGenerator - Setting OrigBLPos and OrigTRPos")
        If autorouteStartData.OrigBLPos Is Nothing Then autorouteStartData.OrigBLPos = PosList(0)
        If autorouteStartData.OrigTRPos Is Nothing Then autorouteStartData.OrigTRPos = PosList(1)
    End Sub

    Private Function GetPathCalculator(ForceRouteOnAUSOTSTrack As Boolean, ForceRouteOnPACOTSTrack As Boolean) As PathCalculator
        Try
            Dim PC As New PathCalculator()
            PC.Initialize(ForceRouteOnAUSOTSTrack, ForceRouteOnPACOTSTrack)
            Return PC
        Catch ex As Exception
            ' The executing assembly's location is added to the message to help find which
            ' deployed copy failed to build the calculator; the original exception stays as the
            ' inner exception.
            Throw New Exception("An error occurred constructing the PathCalculator." & vbNewLine & "Assembly location: " & Assembly.GetExecutingAssembly.Location, ex)
        End Try
    End Function

    Private Sub MakeFLLists()
        Try
            ' Runs on every Initialize, so the shared flight level lists are rebuilt before each
            ' routing attempt.
            FastroutingData.RouteData.MakeFLLists()
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    Public Function GetStartRoute() As clsRoute
        Dim sr As clsRoute = Nothing
        Try
            ' Returns whatever start route is on the start data, Nothing if AddStartRouteItem has
            ' never been called.
            sr = AutorouteStartData.StartRoute
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
        Return sr
    End Function

    Public Function GetShortestRoute() As clsRoute
        ' Route is assigned only by WebAutoRoute, so call this after it; the ToString result is
        ' discarded.
        Route.ToString()
        Return Me.Route
    End Function

    Public Sub AddStartRouteItem(PointIdInt As Integer, Flightlevel As Integer, ATCFlightlevel As Integer, Airway As String, ConnType As String)
        Try
            ' Zero and negative ids are rejected before any lookup; the resolved point is added as
            ' a non-user-defined point.
            If PointIdInt <= 0 Then Throw New Exception("Point Id must be larger than 0")
            Dim Point As IPoint = AutorouteNAVDataHelperInstance.GetPointFromId(PointIdInt)
            AddStartRouteItem(Point, Flightlevel, ATCFlightlevel, Airway, ConnType, False)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    Public Sub AddStartRouteItem(Point As IPoint, Flightlevel As Integer, ATCFlightlevel As Integer, Airway As String, ConnType As String, IsUserDefinedPoint As Boolean)
        Try
            ' An ATC flight level of 0 means "same as the planned level", e.g. Flightlevel 350
            ' with ATCFlightlevel 0 gives 350 for both.
            If ATCFlightlevel = 0 Then ATCFlightlevel = Flightlevel
            ' The start route is created on first use with an empty segment list between ADEP and
            ' DEST.
            If AutorouteStartData.StartRoute Is Nothing Then _
                AutorouteStartData.StartRoute = New clsRoute(AutorouteStartData.ADEP, New List(Of clsAutoRouteSegment), AutorouteStartData.DEST)
            Dim FromPoint As IPoint
            ' Segments chain end to start: the first one leaves from an airport point built from
            ' ADEP, each later one from the previous segment's ToPoint.
            If AutorouteStartData.StartRoute.RouteSegments.Count = 0 Then
                FromPoint = GetAirportPoint(AutorouteStartData.ADEP)
            Else
                FromPoint = AutorouteStartData.StartRoute.RouteSegments(AutorouteStartData.StartRoute.RouteSegments.Count - 1).ToPoint
            End If
            ' Starts as a plain distance segment; only the exact ConnType strings "AWY" and "SRS"
            ' change the type, and only "AWY" records the airway name.
            Dim Segment As New clsAutoRouteSegment(FromPoint, Point, AutorouteStartData.CalcMethod, Flightlevel, ATCFlightlevel, ASType.Dist)
            If ConnType = "AWY" Then
                Segment.Type = ASType.Awy
                Segment.Airway = Airway
            ElseIf ConnType = "SRS" Then
                Segment.Type = ASType.Srs
            End If
            ' Distance is computed before the shape and before adding, so the segment enters the
            ' route with its length already set.
            AutorouteSegmentsFactory.GetDistanceCalculator(AutorouteStartData).CalcDist(Segment, False)
            Segment.Shape = Segment.GetSqlGeographyShape()
            AutorouteStartData.StartRoute.AddSegment(Segment)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    Private Function GetAirportPoint(airport As clsAPT) As IPoint
        Dim Apt As IPoint = Nothing

        If airport Is Nothing Then Return Apt

        ' Builds a point at the airport position with point id 0, using the airport FIR for both
        ' FIR arguments and an empty string for one text field.
        Apt = New EPoint(0,
                         CDbl(airport.Position.Latitude), CDbl(airport.Position.Longitude), airport.FIR, airport.FIR,
                         airport.Id, airport.Icao, airport.Var, "",
                         airport.Name)

        Return Apt
    End Function

    ''' <summary>
    ''' Start web autoroute generation
    ''' </summary>
    ''' <param name="AutorouteStartData"></param>
    Public Sub WebAutoRoute(AutorouteStartData As clsAutorouteStartData)
        ' Each call gets a new GuidString, so log lines of this run share one prefix.
        Try
            Writelog("AutorouteGenerator - Getting WebAutorouteStartData(AutorouteService.clsWebAutorouteStartData) from AutorouteStartData(clsAutorouteStartData)")
            With AutorouteStartData
                .GuidString = Guid.NewGuid.ToString
            End With
            ' The first attempt runs without the extra departure point; the else branch below
            ' turns it on only when this attempt fails.
            AutorouteStartData.ShouldAddAdepDepPoint = False

            Dim logger As ILog = LogManager.GetLogger(GetType(WebAutoRouteGenerator))
            logger.Debug("Allow returning pseudo waypoints: " & AutorouteStartData.AllowReturningPseudoWaypoints.ToString())
            RaiseEvent Autoroute_Action("Calling SimpleAutoroute")
            Writelog("AutorouteGenerator - Calling WebAutoroute (TrayWebAutorouteGeneratorApp.TrayWebAutorouteShared.SimpleWebAutoroute(WebAutorouteStartData)) for " & AutorouteStartData.GuidString)
            ' SimpleAutoroute re-runs Initialize first, so this attempt gets a fresh
            ' PathCalculator and recomputed end point.
            Route = SimpleAutoroute(AutorouteStartData)
            RaiseEvent Autoroute_Action("Response received from WebAutoroute")

            Writelog("AutorouteGenerator - Response received from WebAutoroute")
            ' Only a route that is not Nothing and reports Complete counts as found.
            If Not Route Is Nothing AndAlso Route.Complete Then
                Writelog("AutorouteGenerator - WebAutoroute.Complete. Getting Route from WebAutoroute")
                Writelog("AutorouteGenerator - Adding Route to AutorouteShared.Routes")
                Writelog("AutorouteGenerator - Generating ATCRoute from Route")
                ATCRoute = Route.ToString
                ' Removes every occurrence of the departure id followed by a comma, then trims.
                ' Example: ADEP id "ENGM" and route text "ENGM, ABC DCT XYZ" give "ABC DCT XYZ".
                ATCRoute = ATCRoute.Replace(AutorouteStartData.ADEP.Id & ",", "").Trim
                ATCRoute = ReplacePseudoWaypoints(ATCRoute, AutorouteStartData)
                Writelog("AutorouteGenerator - ATCRoute: " & ATCRoute)
                logger.DebugFormat("AutorouteGenerator - ATCRoute: " & ATCRoute)
                RaiseEvent Autoroute_RouteFound(Route)
            Else
                ' Fallback attempt: both flags stay True on the start data after this call, so a
                ' later run reusing the same object starts with them set.
                RaiseEvent Autoroute_Action("No route found. Add AdepDepPoint and try again")
                ErrorString = String.Empty

                AutorouteStartData.ShouldAddAdepDepPoint = True
                AutorouteStartData.ShouldCreateShortDistanceDCTAutorouteSegments = True
                Route = SimpleAutoroute(AutorouteStartData)

                If Not Route Is Nothing AndAlso Route.Complete Then
                    Writelog("AutorouteGenerator - WebAutoroute.Complete. Getting Route from WebAutoroute")
                    Writelog("AutorouteGenerator - Adding Route to AutorouteShared.Routes")
                    Writelog("AutorouteGenerator - Generating ATCRoute from Route")
                    ATCRoute = Route.ToString
                    ATCRoute = ATCRoute.Replace(AutorouteStartData.ADEP.Id & ",", "").Trim
                    ATCRoute = ReplacePseudoWaypoints(ATCRoute, AutorouteStartData)
                    Writelog("AutorouteGenerator - ATCRoute: " & ATCRoute)
                    RaiseEvent Autoroute_RouteFound(Route)
                Else
                    RaiseEvent Autoroute_Action("No route found")

                    Writelog("AutorouteGenerator - No Route Found")
                    Writelog("AutorouteGenerator - WebAutoroute NOT Complete")
                    ' A Nothing route is swapped for an empty route with an error text, so Route
                    ' and ErrorString are never Nothing after a failed search.
                    If Route Is Nothing Then
                        Route = New clsRoute()
                        Route.ErrorString = "No route found"
                    End If
                    ErrorString = Route.ErrorString
                End If
            End If
            ' Runs for found and failed routes alike, so the list holds one entry per WebAutoRoute
            ' call.
            AddRouteToRoutes(Route)
            RaiseEvent Autoroute_Action("Ready")
        Catch ex As Exception
            ' All failures leave as a plain Exception carrying the inner exception's text, so
            ' callers cannot catch by the original type.
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces pseudo waypoints starting with the letter E, N, S or W with latlon strings.
    ''' </summary>
    ''' <param name="atcRoute">The route text containing pseudo waypoints</param>
    ''' <param name="autorouteStartData">The autoroute start data containing information about what to return with the route</param>
    ''' <returns>The modified route with pseudo waypoints replaced by latlon strings</returns>
    Public Function ReplacePseudoWaypoints(atcRoute As String, autorouteStartData As clsAutorouteStartData) As String
        ' An empty or Nothing route gives String.Empty; when pseudo waypoints are allowed the text
        ' is returned untouched and no lookup is made.
        If String.IsNullOrEmpty(atcRoute) Then Return String.Empty
        If autorouteStartData.AllowReturningPseudoWaypoints Then Return atcRoute

        Dim logger As ILog = LogManager.GetLogger(GetType(WebAutoRouteGenerator))
        logger.Debug("Start replacing pseudo waypoints")
        Dim pseudoWaypointList As List(Of String) = GetAllPseudoWaypoints(atcRoute)
        logger.Debug("Pseudo waypoints list: " & pseudoWaypointList.Count.ToString())
        Dim modifiedATCRoute As String = atcRoute
        ' String.Replace swaps every occurrence of each match, also where the match sits inside a
        ' longer token. When the lookup falls back to the identifier itself, the text is left
        ' unchanged.
        For Each pseudoWaypointItem As String In pseudoWaypointList
            logger.Debug("Replacing pseudo waypoint: " & pseudoWaypointItem)
            Dim latLonString As String = GetLatLonStringForPseudoWaypoint(pseudoWaypointItem)
            modifiedATCRoute = modifiedATCRoute.Replace(pseudoWaypointItem, latLonString)
        Next
        Return modifiedATCRoute
    End Function

    ''' <summary>
    ''' Returns a latlon string for a given pseudo waypoint identifier. If a point in the AutorouteNAVDataHelperInstance.NAVRepo
    ''' can be found with the given identifier a latlon string is returned. If no point is found the given identifier is returned.
    ''' If the point has no position or the position has no latlon string point identifier is returned.
    ''' </summary>
    ''' <param name="pseudoWaypointIdentifier">The identifier for finding a point</param>
    ''' <returns>Normally a lat lon string like: 063557N 0201127W or E42713 but could return pointIdentifier if no point can be found,
    ''' the point has no position or the position has no latlon string.</returns>
    Private Function GetLatLonStringForPseudoWaypoint(pseudoWaypointIdentifier As String) As String
        ' Scans the full waypoint list from the repository for each pseudo waypoint; only a single
        ' exact match is used, so zero or several waypoints with that identifier leave the
        ' identifier unchanged.
        Dim waypointList = AutorouteNAVDataHelperInstance.NAVRepo.GetAllWaypoints(False).Where(Function(w) w.Identifier = pseudoWaypointIdentifier).ToList()
        If waypointList.Count = 1 Then
            Return GetLatLonStringForWaypoint(waypointList.First())
        End If
        Return pseudoWaypointIdentifier
    End Function

    ''' <summary>
    ''' Returns the latlon string for a given point. That is if the point parameter is not Nothing and the Position of
    ''' the point is not Nothing and so on. If the point is valid it returns the point position as a latlon string.
    ''' </summary>
    ''' <param name="point">The point to get the latlon string from</param>
    ''' <returns>Returns the latlon string from a point. If the point is Nothing or the position is Nothing it returns
    ''' String.Empty</returns>
    Private Function GetLatLonStringForWaypoint(point As IPoint) As String
        ' A point without a position gives String.Empty, and ReplacePseudoWaypoints would then
        ' remove the pseudo waypoint from the route text.
        If point Is Nothing OrElse point.Position Is Nothing Then Return String.Empty
        Return point.Position.ToIcaoString()
    End Function

    ''' <summary>
    ''' Gets a list of all the pseudo waypoints in the given atcRoute. The pseudo waypoints are waypoints starting with E, N, S or W.
    ''' </summary>
    ''' <param name="atcRoute">The ATC route string that will contain the pseudo waypoints</param>
    ''' <returns>Returns a list of strings with pseudo waypoints found in the atcRoute string
    ''' Normally the form of the pseudo waypoints could be: "E42713", "N4243W42333" or "042333S"
    ''' If the atcRoute is a null or an empty string or no matches are found on the route a not null list is returned</returns>
    Private Function GetAllPseudoWaypoints(atcRoute As String) As List(Of String)
        ' Always returns a list, never Nothing; duplicates are kept in order of appearance.
        Dim pseudoWaypointList As New List(Of String)
        ' Four coordinate shapes are tried, case-insensitively and without word boundaries: four
        ' digits then a letter, two digits-letter-two digits, letter then four digits, one
        ' digit-letter-three digits. Example: "N4243W42333" yields "N4243" and then "W4233".
        Dim result As MatchCollection = Regex.Matches(atcRoute, "(\d{4}[NEWS])|(\d{2}[NEWS]\d{2})|([NEWS]\d{4})|(\d{1}[NEWS]\d{3})", RegexOptions.IgnoreCase)
        If result Is Nothing OrElse result.Count = 0 Then
            Return pseudoWaypointList
        End If
        For indexMatch = 0 To result.Count - 1
            pseudoWaypointList.Add(result(indexMatch).Value)
        Next
        Return pseudoWaypointList
    End Function

    Private Sub AddRouteToRoutes(Route As clsRoute)
        Try
            ' The list is created on first use, so no constructor setup is needed.
            If Routes Is Nothing Then
                Writelog("AutorouteGenerator - AutorouteShared.Routes Is Nothing - creating a new")
                Routes = New List(Of clsRoute)
            End If
            Routes.Add(Route)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Definer autorute med de bestemte settings
    ''' </summary>
    ''' <param name="AutorouteStartData"></param>
    ''' <returns></returns>
    Private Function SimpleAutoroute(AutorouteStartData As clsAutorouteStartData) As clsRoute
        ' One routing attempt: Initialize is re-run before every call to Autoroute, so changes
        ' made to the start data by a previous attempt flow into the new bounding box and end
        ' point.
        Dim Route As clsRoute
        Try
            Writelog("WebAutorouteApp - SimpleAutoroute called")
            RaiseEvent Autoroute_Action("Creating AutorouteGenerator object")
            Try
                Writelog("WebAutorouteApp - Initializing WebAutorouteGenerator")
                Initialize(AutorouteStartData)

                Writelog("WebAutorouteApp - Calling WebAutorouteGenerator.WebAutoroute")
                Route = Autoroute(AutorouteStartData)
            Catch ex As System.IO.FileNotFoundException
                Route = New clsRoute()
                Route.ErrorString = "The file: " & ex.FileName & " is missing"
            Catch ex As TypeInitializationException
                Route = New clsRoute()
                Route.ErrorString = ex.ToString
            Catch ex As Exception
                ' Any other error leaves both catch blocks and is wrapped by the outer handler.
                Throw ex
            End Try
            Writelog("Returning Route")
            Return Route
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Order matters: the max distance needs EndPosition from Initialize, segments need loaded
    ''' data, and the solution needs the network, so callers must run Initialize first, as the
    ''' constructor and SimpleAutoroute do.
    ''' </summary>
    Public Function Autoroute(AutorouteStartData As clsAutorouteStartData) As clsRoute
        Try
            WriteSettingsToLog(AutorouteStartData)
            Writelog("WebAutoroute process started. ADEP: " & AutorouteStartData.ADEP.Id & " DEST: " & AutorouteStartData.DEST.Id, AutorouteStartData)
            SetMaxDistance(AutorouteStartData)

            ' With no usable departure point the helper searches for candidates near the departure
            ' side, with FindNAVPrecision set to 50 first.
            If AutorouteStartData.FromItem Is Nothing OrElse AutorouteStartData.FromItem.Point Is Nothing Then
                'Ingen dep-punkt
                AutorouteStartData.FindNAVPrecision = 50
                Writelog("WebAutoroutetype: Route with no dep-point specified", AutorouteStartData)
                Writelog("Creating FromItemList", AutorouteStartData)
                RemoveHandler AutorouteNAVDataHelperInstance.Autoroute_Action, AddressOf AutorouteNAVDataHelperInstance_Autoroute_Action
                If DebugOutputToLog Then AddHandler AutorouteNAVDataHelperInstance.Autoroute_Action, AddressOf AutorouteNAVDataHelperInstance_Autoroute_Action
                AutorouteStartData.FromItemList = AutorouteNAVDataHelperInstance.GetFromItemList(AutorouteStartData)

                ' With no candidates an error route is returned at once, before any data loading
                ' or network building.
                If AutorouteStartData.FromItemList.Count = 0 Then
                    Writelog("No dep-points found. Exiting function", AutorouteStartData)
                    Dim c As New clsRoute()
                    c.ErrorString = "No dep-points found. Route cannot be created"
                    Return c
                Else
                    Dim CNT As Integer = AutorouteStartData.FromItemList.Count
                    Writelog(CNT.ToString & " dep-points found.", AutorouteStartData)
                End If
            Else
                'Der er specificeret dep-punkt
                Writelog("WebAutoroutetype: Route with dep-point specified: " & AutorouteStartData.FromItem.Identifier, AutorouteStartData)
                Writelog("Clearing FromItemList", AutorouteStartData)
                ' A given departure point replaces any candidates left from an earlier run, so the
                ' list holds exactly this one point.
                AutorouteStartData.FromItemList.Clear()
                Writelog("Adding dep-point to FromItemList", AutorouteStartData)
                AutorouteStartData.FromItemList.Add(New AutorouteDeparturePoint(AutorouteStartData.FromItem.Point))
                Writelog("Setting DepItem", AutorouteStartData)
                AutorouteStartData.DepItem = AutorouteStartData.FromItem.Point

                ' When a start route exists, a direct segment to the departure point is appended
                ' at the planned flight levels, carrying whether that point is a user waypoint.
                If AutorouteStartData.StartRoute IsNot Nothing Then
                    Writelog("Adding StartRouteItem", AutorouteStartData)
                    Dim IsDepPointAUserDefinedPointType As Boolean = TypeOf AutorouteStartData.FromItem.Point Is EUserWaypoint

                    AddStartRouteItem(AutorouteStartData.FromItem.Point, AutorouteStartData.Flightlevel, AutorouteStartData.ATCFlightlevel, "", "DCT", IsDepPointAUserDefinedPointType)


                    Writelog("Saving copy of StartRoute as StartRouteGem", AutorouteStartData)
                    Dim StartRouteGem As clsRoute = AutorouteStartData.StartRoute.Clone
                End If
            End If

            ' Whether NAT tracks are used is decided here, before LoadData, from the same start
            ' data.
            AutorouteNAVDataHelperInstance.SetUseNatTracks(AutorouteStartData)
            Writelog("Loading Data", AutorouteStartData)
            RemoveHandler AutorouteNAVDataHelperInstance.Autoroute_Action, AddressOf AutorouteNAVDataHelperInstance_Autoroute_Action
            If DebugOutputToLog Then
                ' Action events are switched on only in debug mode and are never switched off
                ' here; the constructor and the Initialize calls before this point leave the flag
                ' False.
                AutorouteShared.RaiseActionEvents = True
                AddHandler AutorouteNAVDataHelperInstance.Autoroute_Action, AddressOf AutorouteNAVDataHelperInstance_Autoroute_Action
            End If
            Dim logger As ILog = LogManager.GetLogger(GetType(WebAutoRouteGenerator))
            logger.DebugFormat("AutorouteStartData.CalcMethod: {0}", AutorouteStartData.CalcMethod.ToString())

            AutorouteNAVDataHelperInstance.LoadData(AutorouteStartData)
            Writelog("Data loaded", AutorouteStartData)
            Writelog($"Number of ArrPoints: {AutorouteStartData.ArrPoints.Count}", AutorouteStartData)

            RaiseEvent Autoroute_Action("Creating autoroutesegments")
            Writelog("Creating autoroutesegments", AutorouteStartData)
            ' Reuses the segments already on the start data unless there are none or
            ' ReloadSegments is set.
            CreateAutoRouteSegments(AutorouteStartData)
            For Each item In AutorouteStartData.AutoRouteSegments.Keys
                Writelog($"Autoroute segment: {item} found")
            Next
            Writelog("Autoroutesegments created. Number of autoroutesegments: " & AutorouteStartData.AutoRouteSegments.Count.ToString, AutorouteStartData)
            RaiseEvent Autoroute_Action("Number of autoroutesegments: " & AutorouteStartData.AutoRouteSegments.Count.ToString)

            Writelog("Creating RouteOptimizerNetwork", AutorouteStartData)
            RaiseEvent Autoroute_Action("Creating Route Optimizer Network")
            Writelog(AutorouteStartData)
            ' The network is built from the start data as it stands after segment creation,
            ' including any segments removed around arrival routes.
            PathCalculator.CreateRouteOptNetwork(AutorouteStartData)
            Writelog("RouteOptimizerNetwork created", AutorouteStartData)
            RaiseEvent Autoroute_Action("Route Optimizer Network created")

            Writelog("Creating RouteOptimizerSolution", AutorouteStartData)
            RaiseEvent Autoroute_Action("Creating Route Optimizer Solution")
            Dim Route = PathCalculator.CreateRouteOptSolution(AutorouteStartData)
            Writelog("RouteOptSolution created", AutorouteStartData)
            RaiseEvent Autoroute_Action("Route Optimizer Solution created")

            Return Route
        Catch ex As System.IO.FileNotFoundException
            Throw ex
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Logs a fixed set of settings at debug level whatever the Debug flag says; optional members
    ''' are skipped when Nothing, and list-valued ones are shown only as counts.
    ''' </summary>
    Private Sub WriteSettingsToLog(autorouteStartData As clsAutorouteStartData)
        If autorouteStartData Is Nothing Then Return

        Dim logger As ILog = LogManager.GetLogger(GetType(WebAutoRouteGenerator))
        logger.Debug("**************************Autoroute Settings*********************************")

        If autorouteStartData.ADEP IsNot Nothing Then
            logger.DebugFormat("ADEP: {0} - {1}", autorouteStartData.ADEP.Id, autorouteStartData.ADEP.FIR)
        End If
        If autorouteStartData.DEST IsNot Nothing Then
            logger.DebugFormat("DEST: {0} - {1}", autorouteStartData.DEST.Id, autorouteStartData.DEST.FIR)
        End If
        If autorouteStartData.ArrPoints IsNot Nothing Then logger.DebugFormat("ArrPoints: {0}", autorouteStartData.ArrPoints.Count)
        If autorouteStartData.DepItem IsNot Nothing Then
            logger.DebugFormat("DepItem: {0} - {1}", autorouteStartData.DepItem.Identifier, autorouteStartData.DepItem.FIR)
        End If

        If Not String.IsNullOrEmpty(autorouteStartData.EndPointID) Then logger.DebugFormat("EndPointID: {0}", autorouteStartData.EndPointID)
        If autorouteStartData.EndPosition IsNot Nothing Then logger.DebugFormat("EndPosition: {0}", autorouteStartData.EndPosition.ToString())

        If autorouteStartData.FromItemList IsNot Nothing Then logger.DebugFormat("FromItemList: {0}", autorouteStartData.FromItemList.Count)
        If autorouteStartData.ViaItem IsNot Nothing Then
            logger.DebugFormat("ViaItem: {0} - {1}", autorouteStartData.ViaItem.Identifier, autorouteStartData.ViaItem.FIR)
        End If

        If Not String.IsNullOrEmpty(autorouteStartData.ACFTType) Then logger.DebugFormat("ACFTType: {0}", autorouteStartData.ACFTType)

        logger.DebugFormat("Flightlevel: {0}", autorouteStartData.Flightlevel)
        logger.DebugFormat("ATCFlightlevel: {0}", autorouteStartData.ATCFlightlevel)
        logger.DebugFormat("ArrDist: {0}", autorouteStartData.ArrDist)
        logger.DebugFormat("STARArrDist: {0}", autorouteStartData.StarArrDist)
        If Not String.IsNullOrEmpty(autorouteStartData.AvoidFIR) Then logger.DebugFormat("AvoidFIR: {0}", autorouteStartData.AvoidFIR)
        logger.DebugFormat("CDR2Closed: {0}", autorouteStartData.CDR2Closed)
        logger.DebugFormat("CalcMethod: {0}", autorouteStartData.CalcMethod)
        logger.DebugFormat("ForceUsingOTS: {0}", autorouteStartData.ForceUsingOTS)
        If autorouteStartData.FromItem IsNot Nothing Then logger.DebugFormat("FromItem: {0}", autorouteStartData.FromItem.Identifier)
        logger.DebugFormat("LimitSetting: {0}", autorouteStartData.LimitSetting)
        logger.DebugFormat("MaxCourseDiff: {0}", autorouteStartData.MaxCourseDiff)
        logger.DebugFormat("MaxDistMinBuffer: {0}", autorouteStartData.MaxDistMinBuffer)
        logger.DebugFormat("MaxDistance: {0}", autorouteStartData.MaxDistance)
        logger.DebugFormat("MaxRouteDistFactor: {0}", autorouteStartData.MaxRouteDistFactor)
        If autorouteStartData.ViaList IsNot Nothing Then logger.DebugFormat("ViaList: {0}", autorouteStartData.ViaList.Count)
        If autorouteStartData.NotViaList IsNot Nothing Then logger.DebugFormat("NotViaList: {0}", autorouteStartData.NotViaList.Count)
        If autorouteStartData.BottomLeftPosition IsNot Nothing Then logger.DebugFormat("BottomLeftPosition: {0}", autorouteStartData.BottomLeftPosition.ToString())
        If autorouteStartData.TopRightPosition IsNot Nothing Then logger.DebugFormat("TopRightPosition: {0}", autorouteStartData.TopRightPosition.ToString())
        logger.DebugFormat("UseLowerAwysNearDest: {0}", autorouteStartData.UseLowerAwysNearDest)
        logger.Debug("*****************************************************************************")
    End Sub

    ''' <summary>
    ''' The limit is the direct distance from ADEP to EndPosition, or the two legs through FromItem,
    ''' plus a buffer of MaxRouteDistFactor percent that is never below MaxDistMinBuffer. Example:
    ''' distance 1000, factor 10 and minimum buffer 150 give a buffer of 150 and a limit of 1150.
    ''' </summary>
    Public Sub SetMaxDistance(AutorouteStartData As clsAutorouteStartData)
        Try
            If AutorouteStartData.FromItem Is Nothing Then
                AutorouteStartData.MaxDistance = AutorouteStartData.ADEP.Position.GCDistanceTo(AutorouteStartData.EndPosition)
            Else
                AutorouteStartData.MaxDistance = AutorouteStartData.ADEP.Position.GCDistanceTo(AutorouteStartData.FromItem.Position) + AutorouteStartData.FromItem.Position.GCDistanceTo(AutorouteStartData.EndPosition)
            End If
            Dim _MaxDistPercent As Double = AutorouteStartData.MaxRouteDistFactor
            Dim BufferDist = AutorouteStartData.MaxDistance * (_MaxDistPercent / 100)
            If BufferDist < AutorouteStartData.MaxDistMinBuffer Then BufferDist = AutorouteStartData.MaxDistMinBuffer
            ' The buffer is added once, so each call recomputes MaxDistance from scratch instead
            ' of growing it.
            AutorouteStartData.MaxDistance += BufferDist
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    Private Sub CreateAutoRouteSegments(AutorouteStartData As clsAutorouteStartData)
        Dim ReloadSegments As Boolean = False

        Try
            ' Segments are rebuilt when none exist or the caller asks; otherwise existing segments
            ' and any earlier arrival pruning are kept as they are.
            If AutorouteStartData.AutoRouteSegments.Count = 0 Then ReloadSegments = True
            If AutorouteStartData.ReloadSegments = True Then ReloadSegments = True

            If ReloadSegments Then
                Dim logger As ILog = LogManager.GetLogger(GetType(WebAutoRouteGenerator))
                AutorouteNAVDataHelperInstance.CreateAutoRouteSegments(AutorouteStartData)

                If AutorouteStartData IsNot Nothing AndAlso AutorouteStartData.AutoRouteSegments IsNot Nothing Then
                    logger.Debug("**************************Autoroute Segments*********************************")
                    logger.DebugFormat("Number of AutorouteSegments created: {0}", AutorouteStartData.AutoRouteSegments.Count)
                    logger.DebugFormat("Number of AutorouteSegments with zero distance: {0}", AutorouteStartData.AutoRouteSegments.Values.Where(Function(a) a.Dist = 0.0).Count)
                    ' For every arrival-route segment, each non-arrival segment ending at the same
                    ' point id is removed, so that point is reached only through the arrival
                    ' route. Example: an arrival and a direct segment both ending at point 42
                    ' leave only the arrival. The dictionary keeps each removed id once when
                    ' several arrivals share an end point.
                    If AutorouteStartData.ArrivalRoutesExists Then
                        Dim arrivalRoutesList As List(Of clsAutoRouteSegment) = AutorouteStartData.AutoRouteSegments.Values.Where(Function(a) a.IsArrivalRoute).ToList()
                        Dim uniqueArrivals As New Dictionary(Of String, clsAutoRouteSegment)
                        For Each arrival As clsAutoRouteSegment In arrivalRoutesList
                            For Each s As clsAutoRouteSegment In AutorouteStartData.AutoRouteSegments.Values.Where(Function(a) Not a.IsArrivalRoute AndAlso a.ToPoint.PointId = arrival.ToPoint.PointId)
                                If Not uniqueArrivals.ContainsKey(s.Id) Then uniqueArrivals.Add(s.Id, s)
                            Next
                        Next

                        For Each key As String In uniqueArrivals.Keys
                            If AutorouteStartData.AutoRouteSegments.ContainsKey(key) Then
                                AutorouteStartData.AutoRouteSegments.Remove(key)
                            End If
                        Next
                    End If
                    ' Debug aid only: counts and lists segments whose from or to identifier equals
                    ' the configured text; segments are not changed.
                    If Not String.IsNullOrEmpty(DebugSegmentIdentifierMatch) Then
                        Dim matchCount As Integer = AutorouteStartData.AutoRouteSegments.Values.Where(Function(a) IsIdentifierMatch(a, DebugSegmentIdentifierMatch)).Count
                        logger.DebugFormat("Number of AutorouteSegments matching: {0}", matchCount)
                        If matchCount > 0 Then
                            logger.Debug("Matching AutorouteSegments:")
                            For Each segment As clsAutoRouteSegment In AutorouteStartData.AutoRouteSegments.Values.Where(Function(a) IsIdentifierMatch(a, DebugSegmentIdentifierMatch))
                                If segment IsNot Nothing Then
                                    logger.DebugFormat("Segment identifier: {0}", segment.Id)
                                End If
                            Next
                        End If
                    End If
                    logger.Debug("*****************************************************************************")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Exact, case-sensitive comparison against either end point; an empty identifier or Nothing
    ''' segment never matches.
    ''' </summary>
    Private Function IsIdentifierMatch(segment As clsAutoRouteSegment, identifier As String) As Boolean
        If String.IsNullOrEmpty(identifier) OrElse segment Is Nothing Then Return False

        If segment.FromPoint IsNot Nothing Then
            If segment.FromPoint.Identifier = identifier Then Return True
        End If
        If segment.ToPoint IsNot Nothing Then
            If segment.ToPoint.Identifier = identifier Then Return True
        End If
        Return False
    End Function

    Public Property DebugSegmentIdentifierMatch As String
        Get
            Return Me._DebugSegmentIdentifierMatch
        End Get
        Set
            Me._DebugSegmentIdentifierMatch = Value
        End Set
    End Property

End Class
