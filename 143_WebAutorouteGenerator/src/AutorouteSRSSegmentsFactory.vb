' Turns the standard route (SRS) lists held in a clsAutorouteStartData into autoroute segments,
' one segment per usable route running from its first to its last point.
' CreateAutorouteSegmentsFromSRS fixes the order of work. First
' GetUsableAutorouteSegmentsFromSRSList filters the routes. Then CalculateSRSDistances writes each
' route's summed leg length into the route. Last, AddSRSToAutoRouteSegments builds segments keyed
' by Id; it reads srs.Distance, so the distance step must run first. While filtering, the AUSOTS
' and PACOTS track checks also delete entries from AutorouteStartData.AutoRouteSegments, so the
' shared start data changes as a side effect.
Imports SelnoTix.Legacy.AutorouteClasses
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.Utility.ASGeometry.Coordinates
Imports SelnoTix.NavigationDatabase.Interfaces
Imports WebAutorouteGenerator.AutorouteSegmentsExtensionMethods

Public Class AutorouteSRSSegmentsFactory
    ''' <summary>
    ''' Carries progress text to listeners. Most raises are gated by
    ''' AutorouteShared.RaiseActionEvents, but AddSRSToAutoRouteSegments raises it for every added
    ''' segment without that check.
    ''' </summary>
    Public Event Autoroute_Action(strAction As String)

    Public Property AutorouteStartData As clsAutorouteStartData

    ''' <summary>
    ''' When False, ShouldAddSRSAusotsTrack deletes existing segments that begin or end at AUSOTS
    ''' track points before the track itself is judged.
    ''' </summary>
    Private AllowJoinLeaveAUSOTSTrack As Boolean

    ''' <summary>
    ''' When False, ShouldAddSRSPacotsTrack deletes existing segments that begin or end at PACOTS
    ''' track points before the track itself is judged.
    ''' </summary>
    Private AllowJoinLeavePACOTSTrack As Boolean

    ''' <summary>
    ''' Lets DoesSRSTypeApply accept APTAPT routes from any origin into DEST, not only the exact
    ''' ADEP-DEST route. It is seeded in the constructor and can be changed afterwards.
    ''' </summary>
    Public Property ShouldIncludeAllDestRoutes As Boolean

    Public Sub New(ByVal autorouteStartData As clsAutorouteStartData, autorouteNavDataHelper As AutorouteNAVDataHelper)
        Me.AutorouteStartData = autorouteStartData
        ' Copied once here, so later changes to the start data's flag do not reach this property.
        Me.ShouldIncludeAllDestRoutes = autorouteStartData.ShouldLoadAllSRSDestRoutes
        Me.AutorouteNAVDataHelperInstance = autorouteNavDataHelper
    End Sub

    Protected Property AutorouteNAVDataHelperInstance As AutorouteNAVDataHelper

    ''' <summary>
    ''' Returns an empty dictionary when the run is already cancelled. Otherwise the result is keyed
    ''' by segment Id and holds at most one segment per distinct Id.
    ''' </summary>
    Public Function CreateAutorouteSegmentsFromSRS() As Dictionary(Of String, clsAutoRouteSegment)

        Dim dictAutoRouteSegmentsSRS As New Dictionary(Of String, clsAutoRouteSegment)

        Try
            If AutorouteStartData.Cancelled Then Return dictAutoRouteSegmentsSRS

            If AutorouteShared.RaiseActionEvents Then
                RaiseEvent Autoroute_Action("Creating autoroutesegments from Standard routes (" & AutorouteStartData.SRSList.Count & " SRS items)")
            End If

            If AutorouteShared.RaiseActionEvents Then
                RaiseEvent Autoroute_Action("AutorouteStartData.Flightlevel: " & AutorouteStartData.Flightlevel)
            End If

            If AutorouteShared.RaiseActionEvents Then
                ' An empty box is only reported here; the area filter still passes it to
                ' BoundingBoxIntersects.
                If AutorouteStartData.MapBoundingBox.IsEmpty Then
                    RaiseEvent Autoroute_Action("AutorouteStartData.MapBoundingBox is not set")
                Else
                    RaiseEvent Autoroute_Action("AutorouteStartData.MapBoundingBox: Bottom: " & AutorouteStartData.MapBoundingBox.Bottom & ", Top: " & AutorouteStartData.MapBoundingBox.Top & ", Left: " & AutorouteStartData.MapBoundingBox.Left & ", Right: " & AutorouteStartData.MapBoundingBox.Right)
                End If
            End If

            ' Get proper usable autorouteSegments from SRS List
            Dim listSRSData = GetUsableAutorouteSegmentsFromSRSList(AutorouteStartData)

            If AutorouteShared.RaiseActionEvents Then
                RaiseEvent Autoroute_Action("Usable autoroutesegments from Standard routes (" & listSRSData.Count & " SRS items)")
            End If

            ' Must come before AddSRSToAutoRouteSegments, which copies each route's Distance into
            ' its segment and uses it in the max-distance test.
            CalculateSRSDistances(AutorouteStartData, listSRSData)

            ' Add SRSs to AutoRouteSegments
            dictAutoRouteSegmentsSRS = AddSRSToAutoRouteSegments(AutorouteStartData, listSRSData, AutorouteStartData.AvoidFIR)

        Catch ex As Exception
            ' Any failure is rewrapped in a plain Exception whose message is the original's full
            ' text, including its stack trace. Callers therefore see Exception, not the original
            ' type; the other methods here do the same.
            Throw New Exception(ex.ToString)
        End Try

        Return dictAutoRouteSegmentsSRS

    End Function

    ''' <summary>
    ''' Sets each route's Distance to the sum of its leg lengths. Legs of all routes are first built
    ''' and collected by Id so that one CalcDist call measures them together. Then each route sums
    ''' the legs recorded for it. Example: points A, B, C give legs A-B and B-C; with Dist 100 and
    ''' 50 the route gets 150. A leg whose Id repeats within one route is counted once. Routes with
    ''' fewer than two points keep their existing Distance.
    ''' </summary>
    Public Sub CalculateSRSDistances(AutorouteStartData As clsAutorouteStartData, ByRef SRSList As List(Of clsSRSData))

        Try
            Dim prevSRSPoint As clsSRSData.clsSRSPoint
            Dim oSRS As clsSRSData

            Dim dictSegsAll As New Dictionary(Of String, clsAutoRouteSegment)

            ' Keyed by list index. Only routes with two or more points get an entry, and the
            ' second loop applies the same test, so its lookup always finds one.
            Dim dictSegsPrSrs As New Dictionary(Of Integer, Dictionary(Of String, clsAutoRouteSegment))

            Dim srsDist As Double

            Dim iSRSEnd As Integer
            Dim iSRSStart As Integer

            iSRSEnd = SRSList.Count - 1

            For iSRSStart = 0 To iSRSEnd

                oSRS = SRSList.Item(iSRSStart)
                Dim dictOneSrs As New Dictionary(Of String, clsAutoRouteSegment)

                If oSRS.SRSPoints IsNot Nothing AndAlso oSRS.SRSPoints.Count > 1 Then
                    prevSRSPoint = Nothing
                    For Each pt In oSRS.SRSPoints
                        If prevSRSPoint IsNot Nothing Then
                            Dim seg As clsAutoRouteSegment = CreateAutorouteSegmentFromSRSPoints(prevSRSPoint.Point, pt.Point, AutorouteStartData)

                            ' Routes that share a leg share one segment object, so that leg is
                            ' measured once and its Dist serves every route that uses it.
                            If Not dictSegsAll.ContainsKey(seg.Id) Then
                                dictSegsAll.Add(seg.Id, seg)
                            End If
                            If Not dictOneSrs.ContainsKey(seg.Id) Then
                                dictOneSrs.Add(seg.Id, seg)
                            End If
                        End If

                        prevSRSPoint = pt
                    Next
                    dictSegsPrSrs.Add(iSRSStart, dictOneSrs)
                End If
            Next


            ' Measures every collected leg in one batch and fills each segment's Dist, which the
            ' second loop then reads.
            AutorouteSegmentsFactory.GetDistanceCalculator(AutorouteStartData).CalcDist(dictSegsAll, True)

            Dim iSRSTo As Integer

            iSRSTo = SRSList.Count - 1
            For iSRSStart = 0 To iSRSTo
                srsDist = 0

                oSRS = CType(SRSList.Item(iSRSStart), clsSRSData)

                If oSRS.SRSPoints IsNot Nothing AndAlso oSRS.SRSPoints.Count > 1 Then
                    Dim dictOneSrs As Dictionary(Of String, clsAutoRouteSegment) = dictSegsPrSrs(iSRSStart)

                    For Each seg_id As String In dictOneSrs.Keys
                        Dim seg As clsAutoRouteSegment = dictSegsAll(seg_id)
                        srsDist += seg.Dist
                    Next

                    oSRS.Distance = srsDist
                End If
            Next


        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try


    End Sub

    ''' <summary>
    ''' Returns the routes worth turning into segments. An MNPS track must first pass the three
    ''' ShouldAdd checks. Every candidate must then pass the via/not-via test on each leg and have
    ''' at least one point. Finally, ARSegmentIntersectsWithNATTracks must report its first-to-last
    ''' segment as not intersecting. A cancellation during the loop returns the routes gathered so
    ''' far.
    ''' </summary>
    Public Function GetUsableAutorouteSegmentsFromSRSList(ByVal AutorouteStartData As clsAutorouteStartData) As List(Of clsSRSData)

        Dim hasNonCurrentDateRoutes As Boolean

        Dim retListSRSData As New List(Of clsSRSData)

        Try

            If AutorouteStartData.Cancelled Then
                Return retListSRSData
            End If

            If AutorouteShared.RaiseActionEvents Then
                RaiseEvent Autoroute_Action("Getting autoroutesegments from Standard routes (SRSList: " & AutorouteStartData.SRSList.Count & " SRS items)")
            End If

            ' Ordinary routes must match type, flight level and map area to be considered at all.
            Dim listSrsDataMatches = AutorouteStartData.SRSList.Where(Function(s) DoesSRSCriteriaMatch(AutorouteStartData, s)).ToList()

            ' The NAT, AUSOTS and PACOTS lists are appended without DoesSRSCriteriaMatch, so
            ' flight level and map area are not applied to them.
            listSrsDataMatches.AddRange(AutorouteStartData.NATSRSList)
            listSrsDataMatches.AddRange(AutorouteStartData.AUSOTSSRSList)
            listSrsDataMatches.AddRange(AutorouteStartData.PACOTSSRSList)

            If AutorouteStartData.PACOTSSRSList IsNot Nothing Then

                ' These counts only feed the debug log; they do not affect filtering.
                Dim arrIntersectingSRSPACOTS As Integer = (From s In AutorouteStartData.PACOTSSRSList Where s IsNot Nothing AndAlso s.IsMNPSTrack = True).Count
                Dim arrIntersectingSRSNonPACOTS As Integer = (From s In AutorouteStartData.PACOTSSRSList Where s IsNot Nothing AndAlso s.IsMNPSTrack = False).Count

                For Each srs In From s In AutorouteStartData.PACOTSSRSList Where s IsNot Nothing AndAlso s.IsMNPSTrack = False
                    Writelog(String.Format("Generating SRS segments - connecting routes: {0}", srs.Identifier))
                Next

                Writelog(String.Format("Generating SRS segments - number of PACOTS tracks: {0} - number of connecting routes: {1}", arrIntersectingSRSPACOTS, arrIntersectingSRSNonPACOTS))


            End If

            For Each oSRSData As clsSRSData In listSrsDataMatches

                hasNonCurrentDateRoutes = True

                If AutorouteStartData.Cancelled Then
                    Return retListSRSData
                End If

                If oSRSData IsNot Nothing Then

                    ' Non-MNPS routes skip the track checks. For MNPS tracks the checks run left
                    ' to right and stop at the first False. The AUSOTS and PACOTS checks can
                    ' delete existing segments, so their order and short-circuiting matter.
                    If Not oSRSData.IsMNPSTrack OrElse
                       (ShouldAddSRSNATTrack(oSRSData, AutorouteStartData) AndAlso
                        ShouldAddSRSAusotsTrack(oSRSData, AutorouteStartData) AndAlso
                        ShouldAddSRSPacotsTrack(oSRSData, AutorouteStartData)) Then

                        If IsSRSValid(AutorouteStartData, oSRSData) AndAlso CheckViaNotVia(AutorouteStartData, oSRSData.SRSPoints) AndAlso oSRSData.SRSPoints.Count > 0 Then

                            Dim srsFirstPoint As clsSRSData.clsSRSPoint = oSRSData.SRSPoints(0)

                            ' Only this first-to-last chord is tested against NAT tracks, not the
                            ' individual legs of the route.
                            Dim autoroutesegment As clsAutoRouteSegment = CreateAutorouteSegmentFromSRSPoints(srsFirstPoint.Point, oSRSData.LastPoint().Point, AutorouteStartData)

                            If autoroutesegment IsNot Nothing Then
                                ' hasNonCurrentDateRoutes ends up as the negation of the
                                ' intersection test, so a route is kept only when its chord is not
                                ' excluded by ARSegmentIntersectsWithNATTracks.
                                If ARSegmentIntersectsWithNATTracks(autoroutesegment, AutorouteStartData) Then
                                    hasNonCurrentDateRoutes = False

                                Else
                                    hasNonCurrentDateRoutes = True

                                End If
                                If hasNonCurrentDateRoutes Then
                                    Writelog(String.Format("Adding SRS segment: {0}", oSRSData.Identifier))
                                    retListSRSData.Add(oSRSData)

                                End If

                            End If

                        End If


                    End If

                End If


            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return retListSRSData

    End Function


    ''' <summary>
    ''' True when every consecutive pair of points passes AutorouteSegmentsFactory.CheckNotVia. It
    ''' returns False on null input or at the first failing leg. A list with zero or one point has
    ''' no legs and passes.
    ''' </summary>
    Private Function CheckViaNotVia(autorouteStartData As clsAutorouteStartData, srsPoints As List(Of clsSRSData.clsSRSPoint)) As Boolean

        If autorouteStartData Is Nothing OrElse srsPoints Is Nothing Then
            Return False
        End If

        Dim prevSRSPoint As clsSRSData.clsSRSPoint = Nothing

        For Each srsPoint In srsPoints

            If prevSRSPoint IsNot Nothing AndAlso Not AutorouteSegmentsFactory.CheckNotVia(autorouteStartData, prevSRSPoint.Point, srsPoint.Point) Then
                Return False
            End If

            prevSRSPoint = srsPoint

        Next

        Return True

    End Function

    ''' <summary>
    ''' Returns False only for a null route, an empty identifier, or a NAT track while UseNATTracks
    ''' is off. Every other route passes.
    ''' </summary>
    Private Function ShouldAddSRSNATTrack(ByVal srsData As clsSRSData, ByVal autorouteStartData As clsAutorouteStartData) As Boolean

        If srsData Is Nothing OrElse String.IsNullOrEmpty(srsData.Identifier) Then
            Return False
        End If


        Dim IsNatTrack As Boolean = False

        ' The prefix tested here is just NAT, ignoring case, which is broader than the NAT TRACK
        ' prefix IsSrsNatTrack uses when typing segments.
        If (srsData.IsMNPSTrack AndAlso
           srsData.Identifier.ToUpperInvariant().StartsWith("NAT")) Then
            IsNatTrack = True
        End If

        If AutorouteShared.RaiseActionEvents AndAlso IsNatTrack Then
            RaiseEvent Autoroute_Action("Creating autoroutesegments from NAT Track: " & srsData.Identifier)
        End If


        If ((Not autorouteStartData.UseNATTracks) AndAlso IsNatTrack) Then
            Return False
        End If


        Return True

    End Function

    ''' <summary>
    ''' Returns False for a null route, an empty identifier, or an AUSOTS track while
    ''' UseAUSOTSTracks is off. Every other route passes.
    ''' </summary>
    Private Function ShouldAddSRSAusotsTrack(ByVal srsData As clsSRSData, ByVal autorouteStartData As clsAutorouteStartData) As Boolean

        If srsData Is Nothing OrElse String.IsNullOrEmpty(srsData.Identifier) Then
            Return False
        End If


        Dim isAusotsTrack As Boolean = IsSrsAusotsTrack(srsData)

        If AutorouteShared.RaiseActionEvents AndAlso isAusotsTrack Then
            RaiseEvent Autoroute_Action("Creating autoroutesegments from AUSOTS Track: " & srsData.Identifier)
        End If

        ' The removal runs before the UseAUSOTSTracks test, so it happens even when the track is
        ' then rejected. The removal routine does nothing unless this route is an AUSOTS track
        ' with at least two points.
        If Not AllowJoinLeaveAUSOTSTrack Then
            RemoveARSegmentsIntersectingWithAusotsTrack(srsData, autorouteStartData)
        End If

        If (Not (autorouteStartData.UseAUSOTSTracks)) AndAlso
            isAusotsTrack Then

            Return False

        End If

        Return True

    End Function

    ''' <summary>
    ''' Requires both the MNPS flag and an identifier starting with AUSOTS, ignoring case.
    ''' </summary>
    Private Function IsSrsAusotsTrack(ByVal srsData As clsSRSData) As Boolean

        If srsData Is Nothing OrElse String.IsNullOrEmpty(srsData.Identifier) Then
            Return False
        End If

        Return (srsData.IsMNPSTrack AndAlso
                srsData.Identifier.ToUpperInvariant().StartsWith("AUSOTS"))

    End Function

    ''' <summary>
    ''' Guards on AUSOTS type and on at least two points, then hands the track to the generic
    ''' point-by-point removal.
    ''' </summary>
    Private Sub RemoveARSegmentsIntersectingWithAusotsTrack(ByVal srsData As clsSRSData, ByVal autorouteStartData As clsAutorouteStartData)

        If srsData Is Nothing OrElse
            srsData.SRSPoints Is Nothing OrElse
            srsData.SRSPoints.Count < 2 OrElse
            autorouteStartData Is Nothing OrElse
            Not IsSrsAusotsTrack(srsData) Then
            Return
        End If


        If AutorouteShared.RaiseActionEvents Then
            RaiseEvent Autoroute_Action("Removing autoroutesegments that intersects with AUSOTS Track: " & srsData.Identifier)
        End If

        Call RemoveARSegmentsIntersectingWithSRSTrack(srsData, autorouteStartData)

    End Sub


    ''' <summary>
    ''' Same pattern as the AUSOTS check: removal first when joins are not allowed, then rejection
    ''' only if this is a PACOTS track and UsePACOTSTracks is off.
    ''' </summary>
    Private Function ShouldAddSRSPacotsTrack(ByVal srsData As clsSRSData, ByVal autorouteStartData As clsAutorouteStartData) As Boolean

        If srsData Is Nothing OrElse String.IsNullOrEmpty(srsData.Identifier) Then
            Return False
        End If


        Dim isPacotsTrack = IsSrsPacotsTrack(srsData)

        If AutorouteShared.RaiseActionEvents AndAlso isPacotsTrack Then
            RaiseEvent Autoroute_Action("Creating autoroutesegments from PACOTS Track: " & srsData.Identifier)
        End If

        If Not AllowJoinLeavePACOTSTrack Then
            RemoveARSegmentsIntersectingWithPacotsTrack(srsData, autorouteStartData)
        End If


        If (Not (autorouteStartData.UsePACOTSTracks)) AndAlso
        isPacotsTrack Then

            Return False

        End If

        Return True

    End Function

    ''' <summary>
    ''' Requires both the MNPS flag and an identifier starting with PACOTS, ignoring case.
    ''' </summary>
    Private Function IsSrsPacotsTrack(ByVal srsData As clsSRSData) As Boolean

        If srsData Is Nothing OrElse String.IsNullOrEmpty(srsData.Identifier) Then
            Return False
        End If

        Return (srsData.IsMNPSTrack AndAlso
                srsData.Identifier.ToUpperInvariant().StartsWith("PACOTS"))

    End Function

    ''' <summary>
    ''' Guards on PACOTS type and on at least two points before handing off to the generic removal.
    ''' </summary>
    Private Sub RemoveARSegmentsIntersectingWithPacotsTrack(ByVal srsData As clsSRSData, ByVal autorouteStartData As clsAutorouteStartData)

        If srsData Is Nothing OrElse
            srsData.SRSPoints Is Nothing OrElse
            srsData.SRSPoints.Count < 2 OrElse
            autorouteStartData Is Nothing OrElse
            Not IsSrsPacotsTrack(srsData) Then
            Return
        End If


        If AutorouteShared.RaiseActionEvents Then
            RaiseEvent Autoroute_Action("Removing autoroutesegments that intersects with PACOTS Track: " & srsData.Identifier)
        End If

        Call RemoveARSegmentsIntersectingWithSRSTrack(srsData, autorouteStartData)

    End Sub


    ''' <summary>
    ''' Walks the track's usable points in order and deletes segments in
    ''' AutorouteStartData.AutoRouteSegments that touch each point. At the first point it removes
    ''' only segments leaving it, at the last only segments arriving there, and at interior points
    ''' both. Segments arriving at the start or leaving the end are kept, so the track can still be
    ''' entered at its start and left at its end.
    ''' </summary>
    Private Sub RemoveARSegmentsIntersectingWithSRSTrack(ByVal srsData As clsSRSData, ByVal autorouteStartData As clsAutorouteStartData)

        If srsData Is Nothing OrElse
            srsData.SRSPoints Is Nothing OrElse
            srsData.SRSPoints.Count < 2 OrElse
            autorouteStartData Is Nothing Then
            Return
        End If

        If AutorouteShared.RaiseActionEvents Then
            RaiseEvent Autoroute_Action("Removing autoroutesegments that intersects with SRS Track: " & srsData.Identifier)
        End If

        ' Search through SRS-track point by point from start to end
        ' If a point matches a AIRNAVPoint, remove it with helper function

        Dim i As Integer = 0
        Dim pos_in_seg As PartOfSegment = PartOfSegment.Both

        ' Drops null points, points without an ID, and points lying exactly at latitude 0 and
        ' longitude 0. Dropped points never trigger removal and do not count toward the first and
        ' last positions.
        Dim TrackPoints = srsData.SRSPoints.Where(Function(p) p IsNot Nothing AndAlso Not String.IsNullOrEmpty(p.ID) AndAlso Not (Math.Abs(p.Position.Latitude - 0) < Double.Epsilon AndAlso Math.Abs(p.Position.Longitude - 0) < Double.Epsilon)).ToList()
        Dim SRSTrackPoints As Integer = TrackPoints.Count - 1

        For Each srsPoint As clsSRSData.clsSRSPoint In TrackPoints

            ' i counts only points that pass the filter above. End is assigned when that count
            ' reaches the last index among those points.
            If i = 0 Then
                ' Example: four filtered points are tagged Start, Both, Both, End. With a single
                ' filtered point, index 0 is tagged Start because that test comes first.
                pos_in_seg = PartOfSegment.Start
            ElseIf i = SRSTrackPoints Then
                pos_in_seg = PartOfSegment.End
            Else
                pos_in_seg = PartOfSegment.Both
            End If

            Dim count_before As Integer

            If AutorouteShared.RaiseActionEvents Then
                count_before = autorouteStartData.AutoRouteSegments.Count
            End If

            ' Both is sent as "all"; Start and End are sent as their enum names, which the callee
            ' compares after lowering case.
            RemoveIntersectingARSegments(autorouteStartData, srsPoint.ID, srsPoint.Position, If(pos_in_seg = PartOfSegment.Both, "all", pos_in_seg.ToString()))

            If AutorouteShared.RaiseActionEvents Then

                ' The count after minus the count before is zero or negative, so its absolute
                ' value is the number of segments removed.
                count_before = autorouteStartData.AutoRouteSegments.Count - count_before
                RaiseEvent Autoroute_Action(Math.Abs(count_before).ToString() & " autoroutesegments removed")

            End If

            i += 1

        Next

    End Sub

    ''' <summary>
    ''' False when there is no start data, which keeps Writelog silent.
    ''' </summary>
    Private ReadOnly Property DebugOutputToLog As Boolean
        Get
            If AutorouteStartData IsNot Nothing Then
                Return AutorouteStartData.Debug
            End If

            Return False
        End Get

    End Property


    ''' <summary>
    ''' Writes through the logger registered for AutorouteSegmentsFactory, and only when Debug is
    ''' set. Any logging failure is swallowed, so it cannot stop segment generation.
    ''' </summary>
    Protected Sub Writelog(ByVal LogText As String)

        Try

            If DebugOutputToLog Then
                'get logger
                Dim logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(AutorouteSegmentsFactory))

                logger.Debug(LogText)
            End If

        Catch
        End Try


    End Sub

    ''' <summary>
    ''' Used only when naming segments in AddSRSToAutoRouteSegments. It requires the longer NAT
    ''' TRACK prefix, ignoring case.
    ''' </summary>
    Private Function IsSrsNatTrack(ByVal srsData As clsSRSData) As Boolean

        If srsData Is Nothing OrElse String.IsNullOrEmpty(srsData.Identifier) Then
            Return False
        End If

        Return (srsData.IsMNPSTrack AndAlso
                srsData.Identifier.ToUpperInvariant().StartsWith("NAT TRACK"))

    End Function

    ''' <summary>
    ''' Applies only to ordinary routes. Type, flight level and map area are tested in that order,
    ''' stopping at the first failure; a null route fails.
    ''' </summary>
    Private Function DoesSRSCriteriaMatch(ByVal autorouteStartData As clsAutorouteStartData, ByVal srs As clsSRSData) As Boolean

        If srs Is Nothing Then
            Return False
        End If

        Return DoesSRSTypeApply(autorouteStartData, srs) AndAlso
                IsFlightlevelWithinSRSItemLimits(autorouteStartData, srs) AndAlso
                IsSRSItemWithinMapArea(autorouteStartData, srs)

    End Function

    Private Function IsSRSItemWithinMapArea(autorouteStartData As clsAutorouteStartData, srs As clsSRSData) As Boolean

        ' Delegates to the route's own bounding-box test against the map box.
        Return srs.BoundingBoxIntersects(autorouteStartData.MapBoundingBox)

    End Function


    ''' <summary>
    ''' A ToFl of 0 means no upper limit, and both bounds are inclusive. Example: FromFl 100 with
    ''' ToFl 0 accepts flight level 350, while FromFl 100 with ToFl 300 rejects it.
    ''' </summary>
    Private Function IsFlightlevelWithinSRSItemLimits(ByVal autorouteStartData As clsAutorouteStartData, ByVal srs As clsSRSData) As Boolean

        Return (srs.FromFl <= autorouteStartData.Flightlevel AndAlso
                (srs.ToFl = 0 OrElse
                 srs.ToFl >= autorouteStartData.Flightlevel))

    End Function

    ''' <summary>
    ''' Rejects every route when ADEP or DEST is missing, and lets a route with no type pass. Only
    ''' APTAPT is restricted. With ADEP Id X and DEST Id Y, identifier X-Y is accepted, and Z-Y is
    ''' accepted only when ShouldIncludeAllDestRoutes is set. The identifier comparison is
    ''' case-sensitive.
    ''' </summary>
    Private Function DoesSRSTypeApply(ByVal autorouteStartData As clsAutorouteStartData, ByVal srsData As clsSRSData) As Boolean

        If autorouteStartData Is Nothing OrElse
            autorouteStartData.ADEP Is Nothing OrElse
            autorouteStartData.DEST Is Nothing OrElse
            srsData Is Nothing Then
            Return False
        End If

        If srsData Is Nothing OrElse String.IsNullOrEmpty(srsData.Type) Then Return True

        Select Case srsData.Type.ToUpperInvariant()

            Case "APTAPT"
                'Akceptér kun APTAPT-ruter for den specificerede destination

                If srsData.Identifier = autorouteStartData.ADEP.Id & "-" & autorouteStartData.DEST.Id Then
                    Return True

                ElseIf (ShouldIncludeAllDestRoutes AndAlso
                        srsData.Identifier.EndsWith("-" & autorouteStartData.DEST.Id)) Then

                    ' We only want APTAPT with inclusive DEST-routes ...

                    Return True

                Else
                    Return False

                End If

            Case Else

                'SRS-typen kan passe

                Return True


        End Select

    End Function

    ''' <summary>
    ''' True unless some consecutive pair of points fails CheckNotVia; it stops at the first
    ''' failure. A null route or point list gives False.
    ''' </summary>
    Public Function IsSRSValid(ByVal autorouteStartData As clsAutorouteStartData, ByVal srsData As clsSRSData) As Object

        Dim IsValid As Boolean = True

        Try
            If srsData Is Nothing OrElse srsData.SRSPoints Is Nothing Then Return False

            Dim prevSRSPoint As clsSRSData.clsSRSPoint = Nothing

            For Each srsPoint In srsData.SRSPoints

                If prevSRSPoint IsNot Nothing Then

                    If Not AutorouteSegmentsFactory.CheckNotVia(autorouteStartData, prevSRSPoint.Point, srsPoint.Point) Then
                        IsValid = False
                        Exit For
                    End If

                End If
                prevSRSPoint = srsPoint

            Next 'pt

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try


        Return IsValid

    End Function

    ''' <summary>
    ''' Builds a single segment spanning the whole route from its first point to its last.
    ''' Intermediate points are ignored here, so the route's length must come from Distance. Returns
    ''' Nothing for null input, fewer than two points, or a null end point.
    ''' </summary>
    Private Function CreateAutorouteSegmentFromSRSPoints(points As List(Of clsSRSData.clsSRSPoint), autorouteStartData As clsAutorouteStartData) As clsAutoRouteSegment

        If points Is Nothing OrElse Not points.Any() OrElse
            points.Count < 2 OrElse
            autorouteStartData Is Nothing Then
            Return Nothing
        End If

        Dim srsFirstPoint = points.First()
        Dim srsLastPoint = points.Last()

        If srsFirstPoint Is Nothing OrElse srsLastPoint Is Nothing Then
            Return Nothing
        End If

        Return CreateAutorouteSegmentFromSRSPoints(srsFirstPoint.Point, srsLastPoint.Point, autorouteStartData)

    End Function

    ''' <summary>
    ''' The segment takes its calculation method and both flight levels from the start data. Shape
    ''' is filled at creation, so every segment returned already carries its geography.
    ''' </summary>
    Private Function CreateAutorouteSegmentFromSRSPoints(ByVal fromPoint As IPoint, ByVal toPoint As IPoint, ByVal AutorouteStartData As clsAutorouteStartData) As clsAutoRouteSegment

        Dim arSegment As New clsAutoRouteSegment(fromPoint, toPoint, AutorouteStartData.CalcMethod, AutorouteStartData.Flightlevel, AutorouteStartData.ATCFlightlevel, 1)

        arSegment.Shape = arSegment.getSqlGeographyShape

        Return arSegment

    End Function


    ''' <summary>
    ''' True means the segment should be left out. In NAT mode, a segment crossing a NAT track is
    ''' excluded unless it connects with a NAT track or joins the first or last one; segments that
    ''' do not cross stay. In opposite-NAT mode, any crossing of an opposite track excludes the
    ''' segment. With neither mode on, nothing is excluded.
    ''' </summary>
    Private Function ARSegmentIntersectsWithNATTracks(arSegment As clsAutoRouteSegment, autorouteStartData As clsAutorouteStartData) As Boolean

        Try
            'NATTracks or OppositeNATTracks
            'inserts only those segments, that does not link to NAT track
            If autorouteStartData.UseNATTracks = True Then

                If AutorouteSegmentsFactory.DoesNATTrackIntersectWithARSegment(autorouteStartData, arSegment) Then

                    'Insert only those segments that goes into an NAT-track - or first and last NAT-track
                    If AutorouteSegmentsFactory.DoesARSegmentConnectWithNATTrack(autorouteStartData, arSegment) = True OrElse AutorouteSegmentsFactory.DoesARSegmentJoinFirstOrLastNATTrack(autorouteStartData, arSegment) = True Then

                        Return False

                    Else

                        Return True

                    End If

                Else

                    Return False

                End If

            ElseIf autorouteStartData.UseOppositeNATTracks = True Then

                ' if NAT track is in opposite position to flight details don't add segment 

                If AutorouteSegmentsFactory.DoesOppositeNATTrackIntersectWithDCTSegment(autorouteStartData, arSegment) Then

                    Return True

                Else

                    Return False

                End If


            End If


        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Deletes from the shared AutoRouteSegments each segment whose FromPoint (for start or all) or
    ''' ToPoint (for end or all) has the given identifier and lies less than 1 GCDistanceTo unit
    ''' from Position. Ids are collected first and removed afterwards, because removing from a
    ''' Dictionary while enumerating its Values throws. A segment whose FromPoint identifier matches
    ''' is never checked at its ToPoint.
    ''' </summary>
    Public Sub RemoveIntersectingARSegments(ByVal AutorouteStartData As clsAutorouteStartData, ByVal PointId As String, ByVal Position As clsPosition, ByVal StartEndBoth As String)

        Dim removeARSegmentIdList As New List(Of String)

        Try

            For Each segment As clsAutoRouteSegment In AutorouteStartData.AutoRouteSegments.Values
                If segment.FromPoint.Identifier = PointId Then
                    ' The lowered comparison accepts start in any case, but all must arrive in
                    ' lower case.
                    If CalculateDistance(segment.FromPoint.Position, Position) < 1 AndAlso (StartEndBoth.ToLower = "start" OrElse StartEndBoth = "all") Then
                        removeARSegmentIdList.Add(segment.Id)
                        If AutorouteShared.RaiseActionEvents Then
                            RaiseEvent Autoroute_Action("Intersecting autoroutesegment: " & segment.Id & " should be removed")
                        End If
                    End If

                ElseIf segment.ToPoint.Identifier = PointId AndAlso CalculateDistance(segment.ToPoint.Position, Position) < 1 Then

                    If StartEndBoth.ToLower = "end" OrElse StartEndBoth = "all" Then
                        removeARSegmentIdList.Add(segment.Id)

                        If AutorouteShared.RaiseActionEvents Then
                            RaiseEvent Autoroute_Action("Intersecting autoroutesegment: " & segment.Id & " should be removed")
                        End If
                    End If
                End If
            Next

            For Each remID In removeARSegmentIdList

                AutorouteStartData.AutoRouteSegments.Remove(remID)

                If AutorouteShared.RaiseActionEvents Then
                    RaiseEvent Autoroute_Action("Intersecting autoroutesegment removed")
                End If

            Next


        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Builds one segment per route that has at least two points and fits within MaxDistance. Each
    ''' segment gets the route's precomputed Distance, an airway label and the arrival flag. The
    ''' first segment for a given Id wins; later routes producing the same Id are dropped and do not
    ''' set ArrivalRoutesExists.
    ''' </summary>
    Public Function AddSRSToAutoRouteSegments(ByVal autorouteStartData As clsAutorouteStartData, ByVal srsList As List(Of clsSRSData), ByVal avoidFIR As String) As Dictionary(Of String, clsAutoRouteSegment)

        Dim retAutoRouteSegments As New Dictionary(Of String, clsAutoRouteSegment)

        Try

            For Each oSRS As clsSRSData In srsList

                If oSRS.SRSPoints IsNot Nothing AndAlso oSRS.SRSPoints.Count >= 2 Then

                    ' Tilføj AutorouteSegments med SRS's pt's til AutorouteSegments (RetAutorouteSegments)

                    If Not DoesSRSExceedMaxDistance(oSRS) Then

                        Dim arSegment As clsAutoRouteSegment = CreateAutorouteSegmentFromSRSPoints(oSRS.SRSPoints, autorouteStartData)

                        If arSegment IsNot Nothing Then
                            arSegment.Dist = oSRS.Distance
                            arSegment.Airway = oSRS.SRSId.ToString

                            ' When SRSId is 0, the label comes from the identifier for AUSOTS,
                            ' PACOTS or NAT TRACK routes, which also sets the segment type.
                            ' Otherwise it is built from RAD annex and number. Example: annex X
                            ' with number 12 gives RAD-X-12, while no annex with number 0 gives an
                            ' empty airway.
                            If arSegment.Airway = "0" Then
                                If IsSrsAusotsTrack(oSRS) Then
                                    arSegment.Airway = oSRS.Identifier
                                    arSegment.Type = ASType.AusotsTrack
                                ElseIf IsSrsPacotsTrack(oSRS) Then
                                    arSegment.Airway = oSRS.Identifier
                                    arSegment.Type = ASType.PacotsTrack
                                ElseIf IsSrsNatTrack(oSRS) Then
                                    arSegment.Airway = oSRS.Identifier
                                    arSegment.Type = ASType.NatTrack
                                Else

                                    If String.IsNullOrEmpty(oSRS.RADAnnex) AndAlso oSRS.Number = 0 Then
                                        ' Probably an airport to airport route (or has an unknown designator?)
                                        arSegment.Airway = String.Empty
                                    Else
                                        arSegment.Airway = "RAD-" & oSRS.RADAnnex & "-" & oSRS.Number.ToString
                                    End If

                                End If
                            End If

                            arSegment.IsArrivalRoute = IsSRSArrivalRoute(autorouteStartData, oSRS)

                            If Not retAutoRouteSegments.ContainsKey(arSegment.Id) Then

                                If arSegment.IsArrivalRoute Then
                                    autorouteStartData.ArrivalRoutesExists = True
                                End If

                                retAutoRouteSegments.Add(arSegment.Id, arSegment)

                                ' Unlike most progress events here, this one is raised without
                                ' checking RaiseActionEvents.
                                RaiseEvent Autoroute_Action("AutorouteSegment: " & arSegment.Id & " added")

                            End If


                        End If

                    End If

                End If

            Next 'oSRS

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

        Return retAutoRouteSegments

    End Function


    ''' <summary>
    ''' Uses the class's AutorouteStartData rather than a parameter. The total is the great-circle
    ''' distance from ADEP to the route start, plus the route's Distance, plus the great-circle
    ''' distance from the route end to EndPosition. Example: 200 + 1500 + 300 = 2000 exceeds a
    ''' MaxDistance of 1800, so the route is skipped. Missing points or positions return False,
    ''' which keeps the route.
    ''' </summary>
    Private Function DoesSRSExceedMaxDistance(srs As clsSRSData) As Boolean

        If srs Is Nothing OrElse AutorouteStartData Is Nothing Then
            Return False
        End If

        If srs.FirstPoint() Is Nothing OrElse
            srs.FirstPoint().Position Is Nothing OrElse
            srs.LastPoint() Is Nothing OrElse
            srs.LastPoint().Position Is Nothing Then
            Return False
        End If

        If AutorouteStartData.ADEP Is Nothing OrElse
            AutorouteStartData.ADEP.Position Is Nothing OrElse
            AutorouteStartData.EndPosition Is Nothing Then
            Return False
        End If

        Dim distADEPToSrsStart As Double = AutorouteStartData.ADEP.Position.GCDistanceTo(srs.FirstPoint().Position)
        Dim distSrsSTartToSrsEnd As Double = srs.Distance
        Dim distSrsEndToDest As Double = srs.LastPoint().Position.GCDistanceTo(AutorouteStartData.EndPosition)

        If distADEPToSrsStart + distSrsSTartToSrsEnd + distSrsEndToDest > AutorouteStartData.MaxDistance Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' An arrival route only when DEST is also the end point and the identifier ends with DEST's
    ''' Id; the comparison is case-sensitive.
    ''' </summary>
    Private Function IsSRSArrivalRoute(ByRef autorouteStartData As clsAutorouteStartData, srsData As clsSRSData) As Boolean


        If autorouteStartData Is Nothing OrElse
            autorouteStartData.DEST Is Nothing OrElse
             srsData Is Nothing OrElse
             String.IsNullOrEmpty(srsData.Identifier) Then Return False

        If autorouteStartData.DEST.Id = autorouteStartData.EndPointID AndAlso
            srsData.Identifier.EndsWith(autorouteStartData.DEST.Id) Then

            Return True

        End If

        Return False

    End Function

    ''' <summary>
    ''' The four CalculateDistance overloads convert any ISphericalCoordinate argument to
    ''' clsPosition, so every call ends in clsPosition.GCDistanceTo.
    ''' </summary>
    Private Shared Function CalculateDistance(ByVal fromPosition As ISphericalCoordinate, ByVal toPosition As ISphericalCoordinate) As Double

        Return CalculateDistance(New clsPosition(fromPosition.Latitude, fromPosition.Longitude), toPosition)

    End Function

    Private Shared Function CalculateDistance(ByVal fromPosition As ISphericalCoordinate, ByVal toPosition As clsPosition) As Double

        Dim _position As New clsPosition(fromPosition.Latitude, fromPosition.Longitude)

        Return CalculateDistance(_position, toPosition)

    End Function

    Private Shared Function CalculateDistance(ByVal fromPosition As clsPosition, ByVal toPosition As ISphericalCoordinate) As Double

        Dim _position As New clsPosition(toPosition.Latitude, toPosition.Longitude)

        Return CalculateDistance(fromPosition, _position)

    End Function

    Private Shared Function CalculateDistance(ByVal fromPosition As clsPosition, ByVal toPosition As clsPosition) As Double

        Return fromPosition.GCDistanceTo(toPosition)
    End Function

End Class
