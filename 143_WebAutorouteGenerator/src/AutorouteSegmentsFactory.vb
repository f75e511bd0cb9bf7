' Builds the candidate route segments for one autoroute request and stores them in the request's
' AutoRouteSegments dictionary, keyed by segment Id. CreateAutoRouteSegments runs the airway, DCT
' and SRS builders, plus the UDWP builder for airport starts, as parallel tasks. It merges their
' dictionaries, computes distances, then removes segments that touch NotVia points or cross an
' avoided FIR. Airway segments are built here in both directions, each filtered by flight level,
' allowed-area limits, direction, tacan route use, CDR and RAD closures and NotVia. Shared helpers
' test whether a segment joins, crosses or feeds into NAT tracks held in the start data, and
' sub-factory progress messages are re-raised through this class's Autoroute_Action event.
Imports Autoroute = SelnoTix.Legacy.AutorouteClasses
Imports SelnoTix
Imports SelnoTix.Legacy.Navigation
Imports System.Threading.Tasks
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis
Imports SelnoTix.NavigationDatabase.Route
Imports SelnoTix.NavigationDatabase.Entity
Imports SelnoTix.NavigationDatabase.Interfaces
Imports SelnoTix.Utility.ASGeometry
Imports SelnoTix.Utility.ASGeometry.Primitives
Imports SelnoTix.Utility.ASGeometry.Coordinates
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.NavigationDataManager
Imports log4net
Imports Microsoft.SqlServer.Types
Imports Microsoft.VisualBasic.CompilerServices
Imports WebAutorouteGenerator.AutorouteSegmentsExtensionMethods

''' <summary>
''' One instance is bound to the start data given to the constructor; CreateAutoRouteSegments writes
''' its results into that object's segment dictionaries instead of returning them.
''' </summary>
Public Class AutorouteSegmentsFactory
    ''' <summary>
    ''' Carries progress text. Messages forwarded from sub-factories that run inside Task.Run reach
    ''' handlers on worker threads, so a handler must not assume it runs on the caller's thread.
    ''' </summary>
    Public Event Autoroute_Action(strAction As String)
    Property AutorouteStartData As Autoroute.clsAutorouteStartData
    ''' <summary>
    ''' Holds the segment total at the last progress report, so ReportNumberOfSegmentsAdded can
    ''' announce the difference; it is a running marker, not a count of segments this factory built.
    ''' </summary>
    Property SegmentCount As Integer
    Property NavRepo As NavigationRepository
    Public Const AllString As String = "/ALL/"
    ''' <summary>
    ''' Both helpers come from the one AutorouteNAVDataHelper passed to the constructor, so RAD
    ''' checks, limit checks and AvoidFIR checks work on the same navigation data.
    ''' </summary>
    Private Property NAVDataHelperInstance As NavigationDataHelper
    Private Property AutorouteNAVDataHelperInstance As AutorouteNAVDataHelper
    Private m_CDRHandlerInstance As CDRHandler


    ''' <summary>
    ''' Instantiates factory and provides AutorouteStartData
    ''' </summary>
    ''' <param name="autorouteStartData"></param>
    Public Sub New(autorouteStartData As Autoroute.clsAutorouteStartData, autorouteNAVDataHelper As AutorouteNAVDataHelper)
        Me.AutorouteStartData = autorouteStartData
        NavRepo = autorouteNAVDataHelper.NAVRepo
        AutorouteNAVDataHelperInstance = autorouteNAVDataHelper
        NAVDataHelperInstance = AutorouteNAVDataHelperInstance.NAVDataHelperInstance
        ' The CDR handler is created once per factory with the same start data and is then
        ' consulted for every airway segment in both directions.
        CDRHandlerInstance = New CDRHandler(autorouteStartData, NAVDataHelperInstance)
    End Sub

    ''' <summary>
    ''' Creates the Autoroute segments to be used in the calculation based on the start and end point
    ''' Clears existing ones (if found) in the AutoRouteSegments property 
    ''' </summary>
    ''' <remarks>
    ''' If the AutoRouteSegments collection already contains segments then take as loaded from the database at method start time,
    ''' before loading Airway segments and AutorouteUDWPSegments
    ''' </remarks>
    Public Sub CreateAutoRouteSegments()
        Dim reloadSegments As Boolean = False

        Try
            ' The whole build is skipped when segments already exist and ReloadSegments is not
            ' set. On a reload, new segments are added beside any already present, because a
            ' duplicate key is skipped rather than replaced.
            If (AutorouteStartData.AutoRouteSegments.Count = 0 OrElse AutorouteStartData.ReloadSegments) Then
                reloadSegments = True
            End If

            If reloadSegments Then
                'Start with airway segments
                Writelog("Creating AutorouteSegments")
                Dim objTaskList As New List(Of Task)

                Dim udwpTask As Task
                Dim uDWPDictionary As Dictionary(Of String, Autoroute.clsAutoRouteSegment)
                ' UDWP segments are only built when the route starts at an airport; otherwise
                ' uDWPDictionary stays Nothing and the merge step below skips it.
                If AutorouteStartData.FromItem IsNot Nothing AndAlso AutorouteStartData.FromItem.Type = Autoroute.AutorouteItemType.Airport Then
                    ' Each lambda assigns a captured local. Those locals are only read after
                    ' Task.WaitAll, which waits for every task before the merge begins.
                    udwpTask = Task.Run(Sub()
                                            uDWPDictionary = CreateUDWPAutorouteSegments()
                                        End Sub)
                    objTaskList.Add(udwpTask)
                End If

                Dim airwayTask As Task
                Dim airwayDictionary As Dictionary(Of String, Autoroute.clsAutoRouteSegment)

                airwayTask = Task.Run(Sub()
                                          airwayDictionary = CreateAutorouteSegmentsFromAirways()
                                      End Sub)
                objTaskList.Add(airwayTask)

                Dim srsTask As Task
                Dim srsDictionary As Dictionary(Of String, Autoroute.clsAutoRouteSegment)

                srsTask = Task.Run(Sub()
                                       srsDictionary = CreateSRSAutorouteSegments()
                                   End Sub)
                objTaskList.Add(srsTask)

                Dim dctTask As Task
                Dim dctDictionary As Dictionary(Of String, Autoroute.clsAutoRouteSegment)

                dctTask = Task.Run(Sub()
                                       dctDictionary = CreateDCTAutorouteSegments()
                                   End Sub)
                objTaskList.Add(dctTask)

                ' If any builder throws, WaitAll raises an AggregateException once all tasks have
                ' finished, and the Catch below rewraps it as a plain Exception with the full
                ' text.
                Task.WaitAll(objTaskList.ToArray)

                Writelog("AutorouteSegments created. Adding them to AutoRouteSegments.Collection")

                ReportNumberOfSegmentsAdded("Before creating AutorouteSegments from airways")

                ' Merge order decides which builder wins a shared Id: airway first, then DCT, then
                ' UDWP, then short-distance DCT, because AddSegmentToAutorouteSegments keeps the
                ' first value for a key. Example: if the airway and DCT builders both produce Id
                ' X, the airway segment stays.
                For Each segment As KeyValuePair(Of String, Autoroute.clsAutoRouteSegment) In airwayDictionary
                    AddSegmentToAutorouteSegments(AutorouteStartData, segment)
                Next

                ReportNumberOfSegmentsAdded("After creating AutorouteSegments from airways")

                'Create DCT Segments
                For Each segment As KeyValuePair(Of String, Autoroute.clsAutoRouteSegment) In dctDictionary
                    AddSegmentToAutorouteSegments(AutorouteStartData, segment)
                Next
                ReportNumberOfSegmentsAdded("After creating DCT AutorouteSegments")

                'Create UDWP Segments
                If uDWPDictionary IsNot Nothing Then
                    For Each segment As KeyValuePair(Of String, Autoroute.clsAutoRouteSegment) In uDWPDictionary
                        AddSegmentToAutorouteSegments(AutorouteStartData, segment)
                    Next
                    ReportNumberOfSegmentsAdded("After creating UDWP AutorouteSegments")
                End If

                ' Short-distance DCT segments are built synchronously after the parallel merge, so
                ' they are only added where their Id is still free.
                If AutorouteStartData.ShouldCreateShortDistanceDCTAutorouteSegments Then
                    CreateShortDistanceDCTAutorouteSegments(AutorouteStartData)
                End If

                Writelog($"Calculating distance for {AutorouteStartData.AutoRouteSegments.Count} AutoRouteSegments")
                If AutorouteShared.RaiseActionEvents Then RaiseEvent Autoroute_Action("Calculating distance for " & AutorouteStartData.AutoRouteSegments.Count & " AutoRouteSegments")
                ' Distances are computed here, before the SRS segments are merged, so the SRS
                ' segments added below do not pass through CalcDist in this method.
                Dim objDistCalc = GetDistanceCalculator(AutorouteStartData)
                objDistCalc.CalcDist(AutorouteStartData.AutoRouteSegments, False)
                Writelog($"Distance for {AutorouteStartData.AutoRouteSegments.Count} AutoRouteSegments calculated using: {objDistCalc.GetType().ToString()}")

                If AutorouteShared.RaiseActionEvents Then RaiseEvent Autoroute_Action("Calculating distance for " & AutorouteStartData.LowerAutoRouteSegments.Count & " LowerAutoRouteSegments")
                ' The lower dictionary gets its own distance pass with the same calculator
                ' instance.
                objDistCalc.CalcDist(AutorouteStartData.LowerAutoRouteSegments, False)

                'Create SRS Segments
                For Each segment As KeyValuePair(Of String, Autoroute.clsAutoRouteSegment) In srsDictionary
                    AddSegmentToAutorouteSegments(AutorouteStartData, segment)
                Next
                ReportNumberOfSegmentsAdded("After creating AutorouteSegments from SRS")
                ' Filtering runs after every source is merged, so NotVia and AvoidFIR removals
                ' also apply to SRS segments, and to both the standard and the lower dictionaries.
                CheckNotVia(AutorouteStartData, AutorouteStartData.AutoRouteSegments)
                CheckNotVia(AutorouteStartData, AutorouteStartData.LowerAutoRouteSegments)

                Dim Start As DateTime = DateTime.UtcNow
                ' The timestamps only feed debug logging. In the format, "hh" is a 12-hour hour
                ' and "t" is the first character of the AM/PM designator.
                Writelog($"Start checking AvoidFIR for AutorouteSegments: {Start.ToString("yyyyMMdd hh:mm:ss:t")}")
                CheckAvoidFir(AutorouteStartData, AutorouteStartData.AutoRouteSegments)
                Dim Finish As DateTime = DateTime.UtcNow
                Writelog($"AvoidFIR for AutorouteSegments checked: {Finish.ToString("yyyyMMdd hh:mm:ss:t")}. Time spent: {Finish.Subtract(Start).TotalSeconds}")

                Start = DateTime.UtcNow
                Writelog($"Start checking AvoidFIR for LowerAutoRouteSegments: {Start.ToString("yyyyMMdd hh:mm:ss:t")}")
                CheckAvoidFir(AutorouteStartData, AutorouteStartData.LowerAutoRouteSegments)
                Finish = DateTime.UtcNow
                Writelog($"AvoidFIR for LowerAutoRouteSegments checked: {Finish.ToString("yyyyMMdd hh:mm:ss:t")}. Time spent: {Finish.Subtract(Start).TotalSeconds}")
            End If
        Catch ex As Exception
            ' The plain Exception keeps the original text, including inner stack traces, but
            ' callers can no longer catch it by the original exception type.
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Initialises a new DistanceCalculator based on the given <paramref name="autorouteStartData"/> value
    ''' </summary>
    ''' <returns>
    ''' New instance of a DistanceCalculator-Inheriting Type
    ''' </returns>
    ''' <remarks>
    ''' <see cref="AutorouteCalcMethod.gcd"/> yields a <c>GCDistanceCalculator</c> else a <c>CALVELIADistanceCalculator</c>
    ''' is returned
    ''' param <paramref name="autorouteStartData"/> is passed eventually
    ''' </remarks>
    Friend Shared Function GetDistanceCalculator(autorouteStartData As Autoroute.clsAutorouteStartData) As Autoroute.DistanceCalculator
        Try
            ' Only gcd selects great-circle distances. Every other CalcMethod uses
            ' CALVELIADistanceCalculator, which also receives the start data.
            If autorouteStartData.CalcMethod = Autoroute.AutorouteCalcMethod.gcd Then
                Return New Autoroute.GCDistanceCalculator
            Else
                Return New Autoroute.CALVELIADistanceCalculator(autorouteStartData)
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Keeps the first segment stored under a key; a later segment with the same key is silently
    ''' dropped.
    ''' </summary>
    Private Sub AddSegmentToAutorouteSegments(startData As Autoroute.clsAutorouteStartData, segmentKeyAndValue As KeyValuePair(Of String, Autoroute.clsAutoRouteSegment))
        'THe key is the segment ID
        If Not startData.AutoRouteSegments.ContainsKey(segmentKeyAndValue.Key) Then
            AutorouteStartData.AutoRouteSegments.Add(segmentKeyAndValue.Key, segmentKeyAndValue.Value)
        End If
    End Sub

    ''' <summary>
    ''' Checks if any segment is in "NotVia" segment list and removes the segment if it is
    ''' </summary>
    ''' <param name="AutorouteStartData">
    ''' Most importantly contains the list of NotVia waypoints
    ''' </param>
    ''' <param name="ARSegmentList">
    ''' The list of <c>AutorouteSegment</c> which is queried
    ''' </param>
    Friend Shared Sub CheckNotVia(AutorouteStartData As Autoroute.clsAutorouteStartData, ByRef ARSegmentList As Dictionary(Of String, Autoroute.clsAutoRouteSegment))
        ' Ids are collected first and removed afterwards, because removing from a Dictionary while
        ' enumerating its Values throws InvalidOperationException.
        Dim segmentIdsToRemove As New List(Of String)
        Try
            For Each ARSegment As Autoroute.clsAutoRouteSegment In ARSegmentList.Values
                If Not CheckNotVia(AutorouteStartData, ARSegment.FromPoint, ARSegment.ToPoint) Then
                    segmentIdsToRemove.Add(ARSegment.Id)
                End If
            Next
            ' Each segment's Id is used as the lookup key, so an entry is removed only where its
            ' key equals its Id; the guard skips Ids that are not keys.
            For Each aSegment As String In segmentIdsToRemove
                If ARSegmentList.ContainsKey(aSegment) Then ARSegmentList.Remove(aSegment)
            Next
        Catch ex As Exception
            Throw New Exception("AutorouteClasses - AutorouteShared", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Checks if any segment should be removed due to an avoid routeing desire
    ''' </summary>
    ''' <param name="AutorouteStartData"></param>
    ''' <param name="ARSegmentList"></param>
    Friend Sub CheckAvoidFir(AutorouteStartData As Autoroute.clsAutorouteStartData, ByRef ARSegmentList As Dictionary(Of String, Autoroute.clsAutoRouteSegment))
        ' A ConcurrentBag is used because the Parallel.ForEach body adds Ids from many threads at
        ' once; a List would need locking.
        Dim segmentIdsToRemove As New ConcurrentBag(Of String)
        Try
            ' A Nothing or empty AvoidFIR means no FIR is avoided, and the dictionary is left
            ' untouched.
            If String.IsNullOrEmpty(AutorouteStartData.AvoidFIR) Then Return

            ' Segments are only read inside the parallel loop. All removals happen afterwards on
            ' this thread, since the Dictionary must not change during enumeration and is not safe
            ' for concurrent writes.
            Parallel.ForEach(ARSegmentList.Values, Sub(ARSegment)
                                                       If Not AutorouteNAVDataHelperInstance.CheckAvoidFIR(ARSegment, AutorouteStartData.AvoidFIR) Then
                                                           segmentIdsToRemove.Add(ARSegment.Id)
                                                       End If
                                                   End Sub)

            For Each aSegment As String In segmentIdsToRemove
                If ARSegmentList.ContainsKey(aSegment) Then
                    ARSegmentList.Remove(aSegment)
                End If
            Next
        Catch ex As Exception
            Throw New Exception("AutorouteClasses - AutorouteShared", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Checks that the segment is not via any NotVia navpts
    ''' </summary>
    ''' <param name="AutorouteStartData"></param>
    ''' <param name="FromPoint"></param>
    ''' <param name="ToPoint"></param>
    ''' <returns></returns>
    Friend Shared Function CheckNotVia(AutorouteStartData As Autoroute.clsAutorouteStartData, ByVal FromPoint As IPoint, ByVal ToPoint As IPoint) As Boolean
        Try
            Dim isSegmentValid As Boolean = True
            ' An endpoint matches a NotVia point only when the identifier is equal and the
            ' positions are less than 1 unit of GCDistanceTo apart, so a distinct point that
            ' shares the name does not reject the segment. An empty NotViaList leaves every
            ' segment valid.
            For Each NotViaPoint As IPoint In AutorouteStartData.NotViaList

                If FromPoint.Identifier = NotViaPoint.Identifier Then
                    If CalculateDistance(FromPoint.Position, NotViaPoint.Position) < 1 Then
                        isSegmentValid = False
                        Exit For
                    End If
                ElseIf ToPoint.Identifier = NotViaPoint.Identifier Then
                    If CalculateDistance(ToPoint.Position, NotViaPoint.Position) < 1 Then
                        isSegmentValid = False
                        Exit For
                    End If
                End If
            Next
            Return isSegmentValid
        Catch ex As Exception
            Throw New Exception("AutorouteClasses - AutorouteShared", ex)
        End Try
    End Function

    ''' <summary>
    ''' Both ISphericalCoordinate overloads copy latitude and longitude into clsPosition objects, so
    ''' every CalculateDistance call ends in clsPosition.GCDistanceTo, a great-circle distance.
    ''' </summary>
    Private Shared Function CalculateDistance(fromPosition As ISphericalCoordinate, toPosition As ISphericalCoordinate) As Double
        Return CalculateDistance(New clsPosition(fromPosition.Latitude, fromPosition.Longitude), toPosition)
    End Function

    Private Shared Function CalculateDistance(fromPosition As ISphericalCoordinate, toPosition As clsPosition) As Double
        Return CalculateDistance(New clsPosition(fromPosition.Latitude, fromPosition.Longitude), toPosition)
    End Function

    Private Shared Function CalculateDistance(fromPosition As clsPosition, toPosition As ISphericalCoordinate) As Double
        Dim toPosition1 As clsPosition = New clsPosition(toPosition.Latitude, toPosition.Longitude)
        Return CalculateDistance(fromPosition, toPosition1)
    End Function

    Private Shared Function CalculateDistance(fromPosition As clsPosition, toPosition As clsPosition) As Double
        Return fromPosition.GCDistanceTo(toPosition)
    End Function

    ''' <summary>
    ''' Runs on the calling thread after the parallel merge. The RemoveHandler/AddHandler pair keeps
    ''' at most one subscription of the forwarding handler.
    ''' </summary>
    Private Sub CreateShortDistanceDCTAutorouteSegments(autorouteStartData As Autoroute.clsAutorouteStartData)
        Dim shortDistanceData As New AutorouteDCTSegmentsFactory(autorouteStartData, AutorouteNAVDataHelperInstance)
        RemoveHandler shortDistanceData.Autoroute_Action, AddressOf SegmentFactory_Autoroute_Action
        AddHandler shortDistanceData.Autoroute_Action, AddressOf SegmentFactory_Autoroute_Action
        Dim dictionary As Dictionary(Of String, Autoroute.clsAutoRouteSegment) = shortDistanceData.CreateShortDistanceDCTAutorouteSegments
        For Each segmentKeyAndValue As KeyValuePair(Of String, Autoroute.clsAutoRouteSegment) In dictionary
            AddSegmentToAutorouteSegments(autorouteStartData, segmentKeyAndValue)
        Next
    End Sub

    ''' <summary>
    ''' Example: with SegmentCount 0 and 1200 segments, the message reads "1200 segments added" and
    ''' SegmentCount becomes 1200; at 1500 segments the next call reports 300. Unlike the other
    ''' progress messages, it is raised regardless of AutorouteShared.RaiseActionEvents.
    ''' </summary>
    Private Sub ReportNumberOfSegmentsAdded(Text As String)
        SegmentCount = AutorouteStartData.AutoRouteSegments.Count - SegmentCount
        RaiseEvent Autoroute_Action(Text & ": " & SegmentCount.ToString & " segments added")
        SegmentCount = AutorouteStartData.AutoRouteSegments.Count
    End Sub

    ''' <summary>
    ''' Called inside Task.Run from CreateAutoRouteSegments, so the DCT factory and the events it
    ''' raises run on a worker thread.
    ''' </summary>
    Private Function CreateDCTAutorouteSegments() As Dictionary(Of String, Autoroute.clsAutoRouteSegment)
        Dim segmentFactory As New AutorouteDCTSegmentsFactory(AutorouteStartData, AutorouteNAVDataHelperInstance)
        RemoveHandler segmentFactory.Autoroute_Action, AddressOf SegmentFactory_Autoroute_Action
        AddHandler segmentFactory.Autoroute_Action, AddressOf SegmentFactory_Autoroute_Action
        Return segmentFactory.CreateDCTAutorouteSegments
    End Function

    ''' <summary>
    ''' Re-raises every sub-factory message unchanged through this factory's own event.
    ''' </summary>
    Private Sub SegmentFactory_Autoroute_Action(strAction As String)
        RaiseEvent Autoroute_Action(strAction)
    End Sub

    ''' <summary>
    ''' Runs in its own task and is only started for airport departures; its messages are forwarded
    ''' like those of the other builders.
    ''' </summary>
    Private Function CreateUDWPAutorouteSegments() As Dictionary(Of String, Autoroute.clsAutoRouteSegment)
        Dim udwpSegmentFactory As New AutorouteUDWPSegmentsFactory(AutorouteStartData, AutorouteNAVDataHelperInstance)
        RemoveHandler udwpSegmentFactory.Autoroute_Action, AddressOf SegmentFactory_Autoroute_Action
        AddHandler udwpSegmentFactory.Autoroute_Action, AddressOf SegmentFactory_Autoroute_Action
        Return udwpSegmentFactory.CreateUDWPAutorouteSegments
    End Function

    ''' <summary>
    ''' Runs in its own task. The SRS result is merged only after distances are calculated.
    ''' </summary>
    Private Function CreateSRSAutorouteSegments() As Dictionary(Of String, Autoroute.clsAutoRouteSegment)
        Dim srsSegmentFactory As New AutorouteSRSSegmentsFactory(AutorouteStartData, AutorouteNAVDataHelperInstance)
        RemoveHandler srsSegmentFactory.Autoroute_Action, AddressOf SegmentFactory_Autoroute_Action
        AddHandler srsSegmentFactory.Autoroute_Action, AddressOf SegmentFactory_Autoroute_Action
        Return srsSegmentFactory.CreateAutorouteSegmentsFromSRS
    End Function

    ''' <summary>
    ''' Creates the necessary auto route segments for the given airway and adds them to the auto route segments collection
    ''' </summary>
    Public Function CreateAutorouteSegmentsFromAirways() As Dictionary(Of String, Autoroute.clsAutoRouteSegment)
        ' Segments whose MaxFL reaches the requested flight level go into the standard dictionary,
        ' and those below it go into the lower dictionary; lower ones are appended at the end only
        ' where their Id is unused.
        Dim autoRouteSegments As New Dictionary(Of String, Autoroute.clsAutoRouteSegment)
        Dim lowerAutorouteSegmentsDictionary As New Dictionary(Of String, Autoroute.clsAutoRouteSegment)

        Try
            ' A request that is already cancelled returns an empty dictionary. The check inside
            ' the loop below returns whatever was built up to that point.
            If AutorouteStartData.Cancelled Then Return autoRouteSegments

            Dim allAirways As IEnumerable(Of EAirway)
            Dim filteredAirways As List(Of EAirway)

            If AutorouteShared.RaiseActionEvents Then RaiseEvent Autoroute_Action("Getting airways from Navigation repository")
            allAirways = NavRepo.Airways

            If AutorouteShared.RaiseActionEvents Then RaiseEvent Autoroute_Action("Applying filter IsPointInsideOrigBounds")
            ' Keeps airways with at least one segment endpoint inside the original box spanned by
            ' OrigBLPos and OrigTRPos.
            filteredAirways = allAirways.Where(Function(a) a.Segments.Any(Function(s) IsPointInsideOrigBounds(s.From) OrElse IsPointInsideOrigBounds(s.To))).ToList

            Dim depPos As ISphericalCoordinate = New ASSphereCoord2D(AutorouteStartData.ADEP.Position.Latitude, AutorouteStartData.ADEP.Position.Longitude)
            Dim destPos As ISphericalCoordinate = New ASSphereCoord2D(AutorouteStartData.DEST.Position.Latitude, AutorouteStartData.DEST.Position.Longitude)

            If AutorouteShared.RaiseActionEvents Then RaiseEvent Autoroute_Action("Adding Dep/Dest Airways")
            ' Adds airways that have a segment starting less than 200 units from departure or
            ' destination. This can list an airway a second time, which only repeats work because
            ' every add below is guarded by ContainsKey.
            filteredAirways.AddRange(allAirways.Where(Function(a) a.Segments.Any(Function(s) s.From.Position.CalcDistanceTo(depPos, False) < 200 OrElse s.From.Position.CalcDistanceTo(destPos, False) < 200)))

            If AutorouteShared.RaiseActionEvents Then RaiseEvent Autoroute_Action("Iterating through filtered airways - adding segments (forward and reverse)")
            ' Descending identifier order decides which airway's segment keeps an Id when two
            ' airway segments produce the same Id, since the first one stored wins.
            For Each objAirway In filteredAirways.OrderByDescending(Function(a) a.Identifier)
                For Each objAirwaySegment In objAirway.Segments
                    If AutorouteStartData.Cancelled Then Return autoRouteSegments
                    ' Each airway segment is tried in both directions, and each direction applies
                    ' its own direction, minimum level, CDR and RAD rules.
                    AddAirwaySegmentToAutorouteSegments(autoRouteSegments, lowerAutorouteSegmentsDictionary, objAirwaySegment)
                    AddReverseAirwaySegmentToAutorouteSegments(autoRouteSegments, lowerAutorouteSegmentsDictionary, objAirwaySegment)
                Next
            Next

            If AutorouteShared.RaiseActionEvents Then RaiseEvent Autoroute_Action("Iterating through lower autoroute segments - adding them to autoroute segments")
            ' Finish by adding the reversed lower auto route segments with higher limits; these segments will not be
            ' added to the auto route segment list because the hash code of the reversed segment distinguishes them
            ' to the segments from the auto route segment list
            For Each objKey As String In lowerAutorouteSegmentsDictionary.Keys
                If Not autoRouteSegments.ContainsKey(objKey) Then
                    autoRouteSegments.Add(objKey, lowerAutorouteSegmentsDictionary(objKey))
                End If
            Next

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return autoRouteSegments
    End Function

    Private Sub AddAirwaySegmentToAutorouteSegments(autorouteSegments As Dictionary(Of String, Autoroute.clsAutoRouteSegment),
                                                    lowerAutorouteSegments As Dictionary(Of String, Autoroute.clsAutoRouteSegment),
                                                    airwaySegment As EAirwaySegment)

        ' The requested levels are only changed for lower segments near the destination.
        Dim flightlevel As Integer = AutorouteStartData.Flightlevel
        Dim atcFlightlevel As Integer = AutorouteStartData.ATCFlightlevel
        Dim maxFL As Integer
        Dim minFL As Integer

        If airwaySegment IsNot Nothing Then
            NavigationDataHelper.TryGetFlightlevelAsInteger(airwaySegment.MaxFlightLevel, maxFL)
            NavigationDataHelper.TryGetFlightlevelAsInteger(airwaySegment.MinFlightLevel, minFL)
            ' A segment whose minimum level is above the requested level cannot be flown and is
            ' skipped. Example: MinFL 290 with Flightlevel 250 is dropped.
            If minFL <= AutorouteStartData.Flightlevel Then
                Dim fromItem = airwaySegment.From
                Dim toItem = airwaySegment.To

                Dim closeSegment As Boolean = ShouldAirwaySegmentBeClosed(fromItem.Position, toItem.Position, minFL, maxFL)

                If Not closeSegment Then
                    ' A segment below cruise level only gets here if ShouldAirwaySegmentBeClosed
                    ' let it through, which needs UseLowerAwysNearDest and a start within 100 of
                    ' DEST. It is then flown at its maximum level rounded down to a multiple of
                    ' 10. Example: maxFL 245 gives Fix(24.5) * 10 = 240, used for both flight
                    ' level and ATC flight level.
                    If AutorouteStartData.UseLowerAwysNearDest() AndAlso maxFL < AutorouteStartData.Flightlevel AndAlso
                       CalculateDistance(fromItem.Position, AutorouteStartData.DEST.Position) <= 100 Then
                        flightlevel = Fix(maxFL / 10) * 10
                        atcFlightlevel = flightlevel
                    End If

                    ' A segment marked Backward is not flown From to To; the reverse pass handles
                    ' it.
                    If airwaySegment.Direction = EAirwaySegment.DirectionType.Backward Then
                        closeSegment = True
                    End If
                    ' Airways identified as tacan routes are only used when the request allows
                    ' them.
                    If IsTacanRoute(airwaySegment.Airway.Identifier) Then
                        If Not AutorouteStartData.UseTacanRoutes Then closeSegment = True
                    End If
                    If Not closeSegment Then
                        ' A CDRClosure result of -1 excludes the segment, and any other value lets
                        ' it continue; False marks the forward direction.
                        If Not CDRHandlerInstance.CDRClosure(AutorouteStartData, airwaySegment, False) = -1 Then
                            ' RAD is checked at the requested level, not at the lowered level
                            ' computed above.
                            If Not IsAirwaySegmentClosedByRAD(airwaySegment, AutorouteStartData.Flightlevel, False) Then
                                ' RAD says it's not closed
                                If CheckNotVia(AutorouteStartData, fromItem, toItem) Then
                                    ' NotVia is also done
                                    Dim autorouteSegment As Autoroute.clsAutoRouteSegment = CreateAirwayAutoRouteSegment(airwaySegment.From, airwaySegment.To, flightlevel, atcFlightlevel)
                                    autorouteSegment.Airway = airwaySegment.Airway.Identifier
                                    autorouteSegment.MaxFL = maxFL
                                    autorouteSegment.MinFL = minFL
                                    ' A MaxFL below cruise level means the segment can only be
                                    ' part of a lowered route, so it goes to the lower dictionary.
                                    ' Under the closure rule above, this only happens when
                                    ' UseLowerAwysNearDest is set.
                                    If autorouteSegment.MaxFL < AutorouteStartData.Flightlevel Then
                                        ' Segment has to be operated with higher flight levels
                                        If Not lowerAutorouteSegments.ContainsKey(autorouteSegment.Id) Then
                                            lowerAutorouteSegments.Add(autorouteSegment.Id, autorouteSegment)
                                        End If
                                    Else
                                        ' Standard segment
                                        If Not autorouteSegments.ContainsKey(autorouteSegment.Id) Then
                                            autorouteSegments.Add(autorouteSegment.Id, autorouteSegment)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        End If
    End Sub

    Private Function CreateAirwayAutoRouteSegment(fromItem As IPoint, toItem As IPoint, flightlevel As Integer, atcFlightlevel As Integer) As Autoroute.clsAutoRouteSegment
        ' Airway segments are typed ASType.Normal and get their SqlGeography shape when created.
        Dim aRSeg As New Autoroute.clsAutoRouteSegment(fromItem, toItem, AutorouteStartData.CalcMethod, flightlevel, atcFlightlevel, Autoroute.ASType.Normal)
        aRSeg.Shape = aRSeg.GetSqlGeographyShape()
        Return aRSeg
    End Function

    Private Function IsAirwaySegmentClosedByRAD(airwaySegment As EAirwaySegment, flightlevel As Integer, Optional isReverse As Boolean = False) As Boolean
        ' Delegates to the shared navigation helper, passing the request's departure and
        ' destination together with the level and the direction flag.
        Return NAVDataHelperInstance.IsAirwaySegmentClosedByRAD(airwaySegment, AutorouteStartData.ADEP, AutorouteStartData.DEST, flightlevel, isReverse)
    End Function

    Private Sub AddReverseAirwaySegmentToAutorouteSegments(autorouteSegments As Dictionary(Of String, Autoroute.clsAutoRouteSegment),
                                                           lowerAutorouteSegments As Dictionary(Of String, Autoroute.clsAutoRouteSegment),
                                                           airwaySegment As EAirwaySegment)

        Dim flightlevel As Integer = AutorouteStartData.Flightlevel
        Dim atcFlightlevel As Integer = AutorouteStartData.ATCFlightlevel

        Dim maxFL As Integer
        Dim minFL As Integer
        Dim minFLReverse As Integer

        If airwaySegment IsNot Nothing Then
            NavigationDataHelper.TryGetFlightlevelAsInteger(airwaySegment.MaxFlightLevel, maxFL)
            NavigationDataHelper.TryGetFlightlevelAsInteger(airwaySegment.MinFlightLevel, minFL)
            NavigationDataHelper.TryGetFlightlevelAsInteger(airwaySegment.MinFlightLevelReverse, minFLReverse)
            ' The reverse minimum level replaces the forward one only when it is positive.
            ' Example: MinFL 100, MinFLReverse 150 and Flightlevel 140 means the forward pass
            ' keeps the segment and the reverse pass drops it.
            If minFLReverse > 0 Then
                minFL = minFLReverse
            End If
            If minFL <= AutorouteStartData.Flightlevel Then
                ' Endpoints are swapped so the created segment runs To to From; NotVia and the
                ' near-destination test also use the swapped start.
                Dim fromItem = airwaySegment.To
                Dim toItem = airwaySegment.From

                Dim closeSegment As Boolean = ShouldAirwaySegmentBeClosed(fromItem.Position, toItem.Position, minFL, maxFL)

                If Not closeSegment Then
                    If AutorouteStartData.UseLowerAwysNearDest() AndAlso maxFL < AutorouteStartData.Flightlevel AndAlso
                       CalculateDistance(fromItem.Position, AutorouteStartData.DEST.Position) <= 100 Then
                        flightlevel = Fix(maxFL / 10) * 10
                        atcFlightlevel = flightlevel
                    End If


                    ' A segment marked Forward is closed in the reverse pass, mirroring the
                    ' Backward check in the forward pass.
                    If airwaySegment.Direction = EAirwaySegment.DirectionType.Forward Then
                        closeSegment = True
                    End If
                    If IsTacanRoute(airwaySegment.Airway.Identifier) Then
                        If Not AutorouteStartData.UseTacanRoutes Then closeSegment = True
                    End If
                    If Not closeSegment Then
                        ' True marks the reverse direction for both the CDR and the RAD check.
                        If Not CDRHandlerInstance.CDRClosure(AutorouteStartData, airwaySegment, True) = -1 Then
                            If Not IsAirwaySegmentClosedByRAD(airwaySegment, AutorouteStartData.Flightlevel, True) Then
                                ' RAD says it's not closed
                                If CheckNotVia(AutorouteStartData, fromItem, toItem) Then
                                    ' NotVia is also done
                                    Dim autorouteSegment As Autoroute.clsAutoRouteSegment = CreateAirwayAutoRouteSegment(fromItem, toItem, flightlevel, atcFlightlevel)
                                    autorouteSegment.Airway = airwaySegment.Airway.Identifier
                                    autorouteSegment.MaxFL = maxFL
                                    autorouteSegment.MinFL = minFL
                                    If autorouteSegment.MaxFL < AutorouteStartData.Flightlevel Then
                                        ' Segment has to be operated with higher flight levels
                                        If Not lowerAutorouteSegments.ContainsKey(autorouteSegment.Id) Then
                                            lowerAutorouteSegments.Add(autorouteSegment.Id, autorouteSegment)
                                        End If
                                    Else
                                        ' Standard segment
                                        If Not autorouteSegments.ContainsKey(autorouteSegment.Id) Then
                                            autorouteSegments.Add(autorouteSegment.Id, autorouteSegment)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Set only by the constructor through the private setter, so one handler serves the factory's
    ''' whole lifetime.
    ''' </summary>
    Public Property CDRHandlerInstance As CDRHandler
        Get
            Return m_CDRHandlerInstance
        End Get
        Private Set(value As CDRHandler)
            m_CDRHandlerInstance = value
        End Set
    End Property

    Private Function ShouldAirwaySegmentBeClosed(fromPos As ISphericalCoordinate, toPos As ISphericalCoordinate, minFl As Integer, maxFl As Integer) As Boolean
        Return ShouldAirwaySegmentBeClosed(New clsPosition(fromPos.Latitude, fromPos.Longitude), New clsPosition(toPos.Latitude, toPos.Longitude), minFl, maxFl)
    End Function

    ''' <summary>
    ''' Below-cruise segments (maxFl &lt; Flightlevel) close unless UseLowerAwysNearDest is set and
    ''' the start lies at most 100 from DEST; anything still open then closes if it leaves the
    ''' allowed limits. Example: Flightlevel 350, maxFl 300 and UseLowerAwysNearDest stays open 80
    ''' from DEST if within limits, but closes 120 from DEST.
    ''' </summary>
    Private Function ShouldAirwaySegmentBeClosed(fromPos As clsPosition, toPos As clsPosition, minFl As Integer, maxFl As Integer) As Boolean

        Dim closeAirwaySegment As Boolean

        ' Lower all airway segments between FIR that..
        If AutorouteStartData.UseLowerAwysNearDest() Then
            '..lies next to destination
            closeAirwaySegment = maxFl < AutorouteStartData.Flightlevel AndAlso
                                 fromPos.GCDistanceTo(AutorouteStartData.DEST.Position) > 100
        Else
            '..lies below flight level given by the user
            closeAirwaySegment = maxFl < AutorouteStartData.Flightlevel
        End If

        ' The limits check only runs for segments not already closed, which skips that geometry
        ' test for them.
        If Not closeAirwaySegment Then
            ' ..lies inside the given box if the user is only allowed to cruise in a given polygon
            closeAirwaySegment = Not AutorouteNAVDataHelper.IsSegmentWithinLimits(AutorouteStartData, fromPos, toPos)
        End If

        Return closeAirwaySegment
    End Function

    Private ReadOnly Property DebugOutputToLog As Boolean
        Get
            ' Returns False when there is no start data, so Writelog never dereferences Nothing.
            If AutorouteStartData IsNot Nothing Then
                Return AutorouteStartData.Debug
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Logs the given string if debug output is enabled in the autoroute start data.
    ''' </summary>
    ''' <param name="LogText">The text containing the information to log</param>
    '''
    Protected Sub Writelog(LogText As String)
        ' Any logging failure is swallowed, so diagnostics can never abort segment generation.
        Try
            If DebugOutputToLog Then
                Dim log As ILog = LogManager.GetLogger(GetType(AutorouteSegmentsFactory))
                log.Debug(LogText)
            End If
        Catch
            'Do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Checks if the given <paramref name="point"/> is within the area of the original autoroute after NoBreakOut area detection.
    ''' </summary>
    ''' <param name="point">The point to check.</param>
    ''' <returns><c>true</c> if the point lies within the area, <c>false</c> otherwise.</returns>
    Private Function IsPointInsideOrigBounds(point As IPoint) As Boolean
        ' Arguments go in the order bottom latitude, right longitude, top latitude, left
        ' longitude, taken from the two corner positions; the If(..., True, False) just returns
        ' the test result.
        Return If(NavigationDataHelper.IsWithinLimits(point, AutorouteStartData.OrigBLPos.Latitude, AutorouteStartData.OrigTRPos.Longitude, AutorouteStartData.OrigTRPos.Latitude, AutorouteStartData.OrigBLPos.Longitude),
            True, False)
    End Function

    ''' <summary>
    ''' Checks if the given <paramref name="identifier"/> belongs to a tacan route.
    ''' </summary>
    ''' <param name="identifier">The identifier to check.</param>
    ''' <returns><c>true</c> if the identifier belongs to a tacan route, <c>false</c> otherwise.</returns>
    Private Function IsTacanRoute(identifier As String) As Boolean
        Try
            'TR are also tacanroutes but often not promulgated and restricted to certain aircraft
            Dim routeIdentifier = identifier.ToUpperInvariant()
            Return (routeIdentifier.StartsWith("TA") Or routeIdentifier.StartsWith("TB") Or routeIdentifier.StartsWith("TG") Or
                    routeIdentifier.StartsWith("TH") Or routeIdentifier.StartsWith("TL") Or routeIdentifier.StartsWith("TR"))
        Catch ex As Exception
            Throw New Exception("PPSData - clsSQLData", ex)
        End Try
    End Function

    ''' <summary>
    ''' Checks if the given AutorouteSegment joins the first or the last NAT track.
    ''' </summary>
    ''' <param name="ARSegment"></param>
    Public Shared Function DoesARSegmentJoinFirstOrLastNATTrack(AutorouteStartData As Autoroute.clsAutorouteStartData, ARSegment As Autoroute.clsAutoRouteSegment) As Boolean
        ' Tracks are taken in NATSRSList order, using the first IsMNPSTrack entry and the last
        ' one. With a single track both refer to it; with none both stay Nothing and the result is
        ' False.
        Dim bFIRSTNATTrack As Boolean = True
        Dim FirstNATSRSData As clsSRSData
        Dim LastNATSRSData As clsSRSData

        Try
            If (AutorouteStartData Is Nothing OrElse AutorouteStartData.NATSRSList Is Nothing) Then Return False
            For Each NATSRSData As clsSRSData In AutorouteStartData.NATSRSList
                If NATSRSData IsNot Nothing Then
                    If NATSRSData.IsMNPSTrack Then
                        'search only once.. The first added SRSData List entry is the first natTrack
                        If bFIRSTNATTrack Then
                            FirstNATSRSData = NATSRSData
                            bFIRSTNATTrack = False
                        End If
                        LastNATSRSData = NATSRSData
                    End If
                End If
            Next

            ' If neither track matches, execution leaves the Try without a Return, so the function
            ' yields the Boolean default, False.
            If DoesARSegmentJoinNATTrack(FirstNATSRSData, ARSegment) Then Return True
            If DoesARSegmentJoinNATTrack(LastNATSRSData, ARSegment) Then Return True
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Checks if the given AutorouteSegment connects with the given NATTrack. If any walidation fails, false is returned
    ''' </summary>
    ''' <param name="natTrack"></param>
    ''' <param name="ARSegment"></param>
    ''' <returns>True if NATTrack connects with ARSegment, false if not.</returns>
    Private Shared Function DoesARSegmentJoinNATTrack(natTrack As clsSRSData, ARSegment As Autoroute.clsAutoRouteSegment) As Boolean
        Try
            ' A missing track or a track without points cannot be joined.
            If (natTrack Is Nothing OrElse natTrack.SRSPoints Is Nothing OrElse Not natTrack.SRSPoints.Any) Then Return False

            ' An endpoint matches a track point by equal ID and a distance below 1, and the other
            ' endpoint must lie at a higher latitude than that point. Example: From matches a
            ' point at latitude 50 and To is at 55, giving True; with To at 45 the search
            ' continues.
            For Each SRSPoint As clsSRSData.clsSRSPoint In natTrack.SRSPoints
                If SRSPoint.Position IsNot Nothing Then

                    'only consider NATTracks which are North of the AR Segment
                    If ARSegment.FromPoint.Identifier = SRSPoint.ID AndAlso
                       CalculateDistance(ARSegment.FromPoint.Position, SRSPoint.Position) < 1 Then
                        If ARSegment.ToPoint.Position.Latitude > SRSPoint.Position.Latitude Then
                            Return True
                        End If
                    ElseIf ARSegment.ToPoint.Identifier = SRSPoint.ID AndAlso
                       CalculateDistance(ARSegment.ToPoint.Position, SRSPoint.Position) < 1 Then
                        If ARSegment.FromPoint.Position.Latitude > SRSPoint.Position.Latitude Then
                            Return True
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    <SuppressMessage("Microsoft.Design", "CA1024:")>
    Public Shared Function DoesNATTrackIntersectWithARSegment(AutorouteStartData As Autoroute.clsAutorouteStartData, ARSegment As Autoroute.clsAutoRouteSegment) As Boolean
        Try
            If (AutorouteStartData Is Nothing OrElse AutorouteStartData.NATSRSList Is Nothing) Then Return False
            For Each NATSRSData As clsSRSData In AutorouteStartData.NATSRSList
                If NATSRSData IsNot Nothing Then
                    If NATSRSData.IsMNPSTrack Then
                        ' The box spans the segment's two endpoints.
                        Dim boundingBox As New ASBoundingBox(ARSegment.FromPoint.Position, ARSegment.ToPoint.Position)
                        ' Two cheap box tests must both pass before the exact line test against
                        ' the track points runs.
                        If NATSRSData.BoundingBoxIntersects(boundingBox) AndAlso DoBoundingBoxesIntersect(NATSRSData.BoundingBox, boundingBox) Then
                            If NATSRSData.PointsIntersects(New Line(New clsPosition(ARSegment.FromPoint.Position.Latitude, ARSegment.FromPoint.Position.Longitude),
                                                                     New clsPosition(ARSegment.ToPoint.Position.Latitude, ARSegment.ToPoint.Position.Longitude))) Then
                                ' Returns at the first crossing; if no track crosses, the Boolean
                                ' default False is returned.
                                Return True
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    <SuppressMessage("Microsoft.Design", "CA1024:")>
    Public Shared Function DoesOppositeNATTrackIntersectWithDCTSegment(AutorouteStartData As Autoroute.clsAutorouteStartData, ARSegment As Autoroute.clsAutoRouteSegment) As Boolean
        Dim intersects As Boolean

        Try
            ' Same test against the opposite-direction track list, but the loop continues after a
            ' hit and returns the accumulated flag.
            If (AutorouteStartData Is Nothing OrElse AutorouteStartData.NATOppositeSRSList Is Nothing) Then Return False
            For Each NATSRSData As clsSRSData In AutorouteStartData.NATOppositeSRSList
                If NATSRSData IsNot Nothing Then
                    If NATSRSData.IsMNPSTrack Then
                        Dim boundingBox As New ASBoundingBox(ARSegment.FromPoint.Position, ARSegment.ToPoint.Position)
                        If NATSRSData.BoundingBoxIntersects(boundingBox) AndAlso DoBoundingBoxesIntersect(NATSRSData.BoundingBox, boundingBox) Then
                            If NATSRSData.PointsIntersects(New Line(New clsPosition(ARSegment.FromPoint.Position.Latitude, ARSegment.FromPoint.Position.Longitude),
                                                                     New clsPosition(ARSegment.ToPoint.Position.Latitude, ARSegment.ToPoint.Position.Longitude))) Then
                                intersects = True
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return intersects
    End Function

    ''' <summary>
    ''' This method checks if the bounding boxes intersect. 
    ''' Bounding box coordinates correspond 1-to-1 to latitudes and longitudes as bottom-left and top-right coordinates are used.
    ''' </summary>
    ''' <param name="boundingBox1"></param>
    ''' <param name="boundingBox2"></param>
    ''' <returns></returns>
    Private Shared Function DoBoundingBoxesIntersect(boundingBox1 As ASBoundingBox, boundingBox2 As ASBoundingBox) As Boolean
        ' Empty boxes, and boxes whose four edges are all zero within Double.Epsilon, count as
        ' non-intersecting before any SqlGeography work.
        If (boundingBox1.IsEmpty OrElse boundingBox2.IsEmpty) Then Return False
        If (Math.Abs(boundingBox1.Bottom - 0) < Double.Epsilon AndAlso
            Math.Abs(boundingBox1.Top - 0) < Double.Epsilon AndAlso
            Math.Abs(boundingBox1.Left - 0) < Double.Epsilon AndAlso
            Math.Abs(boundingBox1.Right - 0) < Double.Epsilon) Then Return False
        If (Math.Abs(boundingBox2.Bottom - 0) < Double.Epsilon AndAlso
            Math.Abs(boundingBox2.Top - 0) < Double.Epsilon AndAlso
            Math.Abs(boundingBox2.Left - 0) < Double.Epsilon AndAlso
            Math.Abs(boundingBox2.Right - 0) < Double.Epsilon) Then Return False

        Dim polygon1 As SqlGeography = boundingBox1.GetSqlGeographyShape
        Dim polygon2 As SqlGeography = boundingBox2.GetSqlGeographyShape

        ' STIntersects returns a SqlBoolean, and IsTrue is False for both False and Null, so a
        ' null result counts as no intersection.
        Return polygon1.STIntersects(polygon2).IsTrue
    End Function

    ''' <summary>
    ''' Checks if the given AutorouteSegment ends at the first point of a NATTrack.
    ''' </summary>
    ''' <param name="AutorouteStartData"></param>
    ''' <param name="ARSegment"></param>
    ''' <returns>True if AR Segment connects with the first point of a NATTrack closely enough, otherwise false.</returns>
    Public Shared Function DoesARSegmentConnectWithNATTrack(AutorouteStartData As Autoroute.clsAutorouteStartData, ARSegment As Autoroute.clsAutoRouteSegment) As Boolean
        Try
            ' A Nothing start data, track list, segment or ToPoint returns False.
            If (AutorouteStartData Is Nothing OrElse
                AutorouteStartData.NATSRSList Is Nothing OrElse
                ARSegment Is Nothing OrElse
                ARSegment.ToPoint Is Nothing) Then Return False

            For Each NATSRSData As clsSRSData In AutorouteStartData.NATSRSList
                If (NATSRSData.IsMNPSTrack AndAlso NATSRSData.SRSPoints IsNot Nothing) Then
                    ' Only each track's first point counts, and the segment's ToPoint must match
                    ' it by ID within a distance below 1. Assigning the function name keeps the
                    ' loop running, so the result is True if any track matches and the default
                    ' False otherwise.
                    Dim FirstPoint As clsSRSData.clsSRSPoint = NATSRSData.FirstPoint()
                    If FirstPoint IsNot Nothing AndAlso
                       FirstPoint.Position IsNot Nothing AndAlso
                       FirstPoint.ID = ARSegment.ToPoint.Identifier AndAlso
                       CalculateDistance(FirstPoint.Position, ARSegment.ToPoint.Position) < 1 Then
                        DoesARSegmentConnectWithNATTrack = True
                    End If
                End If
            Next

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function
End Class
