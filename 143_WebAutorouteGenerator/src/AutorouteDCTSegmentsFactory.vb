' Builds DCT autoroute segments for one route request from the DCT edges stored in the navigation
' repository. CreateDCTAutorouteSegments fetches every DCT segment type and dispatches on its
' category, and for AREA types on its type name, to a creator. Each creator decides from the
' departure and destination positions whether the type applies. It then queries edges, filters
' each through GetARSegment (limits and course window) and adds it through AddAutorouteSegment,
' where the first segment per Id wins. All creators read the shared clsAutorouteStartData and stop
' early when its Cancelled flag is set, and progress goes out through the Autoroute_Action event.
' CreateShortDistanceDCTAutorouteSegments is a separate entry point that links departure points to
' arrival waypoints when the two lie close together.
Imports SelnoTix.Legacy.AutorouteClasses
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.NavigationDatabase.Entity
Imports SelnoTix.NavigationDatabase.Route
Imports SelnoTix.Utility.ASGeometry.Coordinates

''' <summary>
''' Each instance is bound to one clsAutorouteStartData at construction. Every creator reads flight
''' levels, ADEP, DEST, limits and the Cancelled flag from that object rather than from parameters.
''' </summary>
Public Class AutorouteDCTSegmentsFactory
    ''' <summary>
    ''' Carries progress text to the caller. Most raises are gated by
    ''' AutorouteShared.RaiseActionEvents, but the segment-count reports from
    ''' ReportNumberOfSegmentsAdded are raised unconditionally.
    ''' </summary>
    Public Event Autoroute_Action(ByVal strAction As String)

    ''' <summary>
    ''' Shared request state read by every creator and direction check; set once in the constructor.
    ''' </summary>
    Private Property AutorouteStartData As clsAutorouteStartData
    ''' <summary>
    ''' Source of DCT segment types and DCT edges; taken from the helper passed to the constructor.
    ''' </summary>
    Private Property NavRepo As NavigationRepository
    ''' <summary>
    ''' Half-width of the accepted course window in GetARSegment: an edge is kept only if its course
    ''' lies within this many units of the course from its start point to DEST.
    ''' </summary>
    Private AutorouteMaxCourseDiff As Integer = 60
    ''' <summary>
    ''' Total of AutorouteStartData.AutoRouteSegments at the previous report. It starts at 0, so the
    ''' first report counts everything already present in that collection.
    ''' </summary>
    Private SegmentCount As Integer

    ''' <summary>
    ''' Category names compared against DCTSegmentType.Category.CategoryName in
    ''' CreateDCTAutorouteSegments; a type whose category matches none of them yields no segments.
    ''' </summary>
    Const DCTSegmentNATCategory As String = "NAT"
    Const DCTSegmentAPTCategory As String = "APT"
    Const DCTSegmentFIRCategory As String = "FIR"
    Const DCTSegmentVORCategory As String = "VOR"
    Const DCTSegmentAREACategory As String = "AREA"
    ''' <summary>
    ''' Type names for AREA-category types. Each selects a creator with its own pair of direction
    ''' checks, and an AREA type with any other name is skipped.
    ''' </summary>
    Const DCTSegmentIORRAType = "IORRA"
    Const DCTSegmentAORRAType = "AORRA"
    Const DCTSegmentNPACType = "NPAC"
    Const DCTSegmentSPACType = "SPAC"
    Const DCTSegmentCARSAMType = "CARSAM"
    Const DCTSegmentCANADAType = "CANADA"

    ''' <summary>
    ''' The repository is read from the helper, so NavRepo and the helper's NAVRepo refer to the
    ''' same object after construction.
    ''' </summary>
    Sub New(autorouteStartData As SelnoTix.Legacy.AutorouteClasses.clsAutorouteStartData, autorouteNavDataHelper As AutorouteNAVDataHelper)
        Me.AutorouteStartData = autorouteStartData
        Me.NavRepo = autorouteNavDataHelper.NAVRepo
        Me.AutorouteNAVDataHelperInstance = autorouteNavDataHelper
    End Sub

    ''' <summary>
    ''' Used for airway lookups, waypoint searches and the NAT direction checks.
    ''' </summary>
    Protected Property AutorouteNAVDataHelperInstance As AutorouteNAVDataHelper

    ''' <summary>
    ''' Returns a new dictionary keyed by segment Id holding the DCT segments for every applicable
    ''' type. APT, FIR and VOR types run once per entry of their FIRList, so a type with an empty
    ''' FIRList produces nothing; NAT and AREA types run once per type. Departure links made after
    ''' the loop go into AutorouteStartData.AutoRouteSegments, not into the returned dictionary.
    ''' </summary>
    Public Function CreateDCTAutorouteSegments() As Dictionary(Of String, clsAutoRouteSegment)
        Dim autorouteSegments As New Dictionary(Of String, clsAutoRouteSegment)
        ' Holds the type being processed so that the wrapped exception can name the type that
        ' failed.
        Dim dctTypeName As String = ""
        Try
            ' Counts are taken from AutorouteStartData.AutoRouteSegments, so these reports
            ' describe that collection and not the local dictionary filled below.
            ReportNumberOfSegmentsAdded("Before creating DCT segments")
            Dim dctTypes As List(Of DCTSegmentType) = Me.NavRepo.GetAllDctSegmentTypes()
            For Each dctType In dctTypes
                dctTypeName = dctType.TypeName
                If dctType.Category.CategoryName = DCTSegmentNATCategory Then
                    Me.CreateNATDCTAutorouteSegments(dctType, autorouteSegments)
                ElseIf dctType.Category.CategoryName = DCTSegmentAPTCategory Then
                    ' For APT types the FIR entry selects the two-character airport prefix that
                    ' decides whether ADEP or DEST qualifies.
                    For Each fir As String In dctType.FIRList
                        Me.CreateAPTDCTAutorouteSegments(autorouteSegments, dctType, fir)
                    Next
                ElseIf dctType.Category.CategoryName = DCTSegmentFIRCategory Then
                    ' The edge query inside depends only on dctType and the start data, so each
                    ' FIR entry repeats the same fetch; the FIR value only changes the progress
                    ' text, and duplicate Ids are dropped.
                    For Each fir As String In dctType.FIRList
                        Me.CreateFIRDCTAutorouteSegments(autorouteSegments, dctType, fir)
                    Next
                ElseIf dctType.Category.CategoryName = DCTSegmentVORCategory Then
                    For Each fir As String In dctType.FIRList
                        Me.CreateVORDCTAutorouteSegments(autorouteSegments, dctType, fir)
                    Next
                ElseIf dctType.Category.CategoryName = DCTSegmentAREACategory Then
                    ' AREA types are told apart by type name; each name maps to a creator that
                    ' first runs its own eastbound and westbound checks.
                    If dctType.TypeName = DCTSegmentSPACType Then
                        Me.CreateSPACDCTAutorouteSegments(autorouteSegments, dctType)
                    ElseIf dctType.TypeName = DCTSegmentNPACType Then
                        Me.CreateNPACDCTAutorouteSegments(autorouteSegments, dctType)
                    ElseIf dctType.TypeName = DCTSegmentAORRAType Then
                        Me.CreateAORRADCTAutorouteSegments(autorouteSegments, dctType)
                    ElseIf dctType.TypeName = DCTSegmentIORRAType Then
                        Me.CreateIORRADCTAutorouteSegments(autorouteSegments, dctType)
                    ElseIf dctType.TypeName = DCTSegmentCARSAMType Then
                        Me.CreateCARSAMDCTAutorouteSegments(autorouteSegments, dctType)
                    ElseIf dctType.TypeName = DCTSegmentCANADAType Then
                        Me.CreateCANADADCTAutorouteSegments(autorouteSegments, dctType)
                    End If
                End If
                ' Raised after every type, including ones whose category or type name matched no
                ' branch.
                ReportNumberOfSegmentsAdded(String.Format("After creating DCT segments for {0} - {1}", dctType.TypeName, dctType.Description))
            Next
            ' Departure points without airway connections are linked directly to nearby points
            ' that have airways or are arrival points.
            If Me.AutorouteStartData.FromItemList IsNot Nothing AndAlso Me.AutorouteStartData.FromItemList.Any() Then
                For Each item In Me.AutorouteStartData.FromItemList
                    If Not (Me.AutorouteNAVDataHelperInstance.HasAirways(item.Point)) Then
                        Me.CreateDeparturePointConnections(item.Point, Me.AutorouteStartData.AutoRouteSegments)
                        Continue For
                    End If
                Next
            End If

        Catch er As Exception
            ' Rewrapping as a plain Exception keeps the original text, including its stack trace,
            ' in the message but not its exception type.
            Throw New Exception("Error creating DCT segments - " & dctTypeName & er.ToString)
        End Try
        Return autorouteSegments
    End Function
    ''' <summary>
    ''' Adds area segments only when the flight is judged SPAC eastbound or westbound. Both checks
    ''' return False when ADEP, DEST or either position is missing, so such requests add nothing.
    ''' </summary>
    Public Sub CreateSPACDCTAutorouteSegments(autorouteSegments As Dictionary(Of String, clsAutoRouteSegment), dctType As DCTSegmentType)
        Dim CreateDCT As Boolean = False
        Try
            ' Checked at the start of each creator, so a cancelled request stops adding segments
            ' at the next type or FIR entry.
            If Me.AutorouteStartData.Cancelled Then Exit Sub
            If CheckSPACEastbound(Me.AutorouteStartData) OrElse CheckSPACWestbound(Me.AutorouteStartData) Then CreateDCT = True
            If CreateDCT Then
                Me.CreateAreaDCTAutorouteSegments(autorouteSegments, dctType, DCTSegmentSPACType)
            End If
        Catch ex As Exception
            ' Callers receive a plain Exception whose message is the full text of the original, so
            ' specific exception types cannot be caught above this point.
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Searches around the departure point and adds a DCT segment to every found point that has
    ''' airways or is a matching arrival point. If the dictionary passed is Nothing a local one is
    ''' created, and the segments built are then not visible to the caller.
    ''' </summary>
    Private Sub CreateDeparturePointConnections(departurePoint As SelnoTix.NavigationDatabase.Interfaces.IPoint, autoRouteSegments As Dictionary(Of String, clsAutoRouteSegment))
        If autoRouteSegments Is Nothing Then autoRouteSegments = New Dictionary(Of String, clsAutoRouteSegment)
        If departurePoint IsNot Nothing Then
            ' The departure position is copied into a clsPosition for the search, with 100 passed
            ' as the search argument.
            Dim checkPoints As List(Of SelnoTix.NavigationDatabase.Interfaces.IPoint) = Me.AutorouteNAVDataHelperInstance.NAVDataHelperInstance.FindWaypointsFromNAV2(New clsPosition(departurePoint.Position.Latitude, departurePoint.Position.Longitude), 100)
            ' IsArrivalPoint needs both a matching identifier and a position within 1 unit, so a
            ' waypoint with the same name elsewhere does not qualify.
            For Each checkPoint In checkPoints.Where(Function(n) Me.AutorouteNAVDataHelperInstance.HasAirways(n) OrElse IsArrivalPoint(n, AutorouteStartData.ArrPoints))
                Dim ARSegment As clsAutoRouteSegment = Me.CreateDCTAutorouteSegment(departurePoint, checkPoint, Me.AutorouteStartData.Flightlevel, Me.AutorouteStartData.ATCFlightlevel)
                Me.AddAutorouteSegment(autoRouteSegments, ARSegment)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Nothing segments and repeated Ids are ignored, so the first segment added for an Id is the
    ''' one kept.
    ''' </summary>
    Private Sub AddAutorouteSegment(autoRouteSegments As Dictionary(Of String, clsAutoRouteSegment), autorouteSegment As clsAutoRouteSegment)
        If autoRouteSegments IsNot Nothing AndAlso autorouteSegment IsNot Nothing AndAlso Not autoRouteSegments.ContainsKey(autorouteSegment.Id) Then
            autoRouteSegments.Add(autorouteSegment.Id, autorouteSegment)
        End If
    End Sub
    ''' <summary>
    ''' Looks the point's identifier up among the arrival points and returns True only if the stored
    ''' position is within 1 great-circle unit of the point. Example: a key match 0.4 away returns
    ''' True, a key match 3.0 away returns False.
    ''' </summary>
    Private Function IsArrivalPoint(point As SelnoTix.NavigationDatabase.Interfaces.IPoint, arrivalPoints As Dictionary(Of String, clsPosition)) As Boolean
        If point Is Nothing OrElse arrivalPoints Is Nothing OrElse Not arrivalPoints.Any() OrElse Not arrivalPoints.ContainsKey(point.Identifier) Then
            Return False
        End If
        Dim arrivalPointDistance As Double = arrivalPoints(point.Identifier).GCDistanceTo(New clsPosition(point.Position.Latitude, point.Position.Longitude))
        If arrivalPointDistance <= 1 Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same pattern as the other area creators, with the NPAC direction checks deciding whether the
    ''' AREA type applies.
    ''' </summary>
    Private Sub CreateNPACDCTAutorouteSegments(autorouteSegments As Dictionary(Of String, clsAutoRouteSegment), dctType As DCTSegmentType)
        Dim CreateDCT As Boolean = False
        Try
            If Me.AutorouteStartData.Cancelled Then Exit Sub
            If CheckNPACEastbound(Me.AutorouteStartData) OrElse CheckNPACWestbound(Me.AutorouteStartData) Then CreateDCT = True
            If CreateDCT Then
                Me.CreateAreaDCTAutorouteSegments(autorouteSegments, dctType, DCTSegmentNPACType)
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Applies the IORRA type only when both ends lie below latitude 30 and the route crosses
    ''' longitude 80 in either direction.
    ''' </summary>
    Private Sub CreateIORRADCTAutorouteSegments(autorouteSegments As Dictionary(Of String, clsAutoRouteSegment), dctType As DCTSegmentType)
        Dim CreateDCT As Boolean = False
        Try
            If Me.AutorouteStartData.Cancelled Then Exit Sub
            If CheckIORRAEastbound(Me.AutorouteStartData) OrElse CheckIORRAWestbound(Me.AutorouteStartData) Then CreateDCT = True
            If CreateDCT Then
                Me.CreateAreaDCTAutorouteSegments(autorouteSegments, dctType, DCTSegmentIORRAType)
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Applies the CARSAM type only when both ends lie below latitude 30 and the route crosses
    ''' longitude -30 in either direction.
    ''' </summary>
    Private Sub CreateCARSAMDCTAutorouteSegments(autorouteSegments As Dictionary(Of String, clsAutoRouteSegment), dctType As DCTSegmentType)
        Dim CreateDCT As Boolean = False
        Try
            If Me.AutorouteStartData.Cancelled Then Exit Sub
            If CheckCARSAMEastbound(Me.AutorouteStartData) OrElse CheckCARSAMWestbound(Me.AutorouteStartData) Then CreateDCT = True
            If CreateDCT Then
                Me.CreateAreaDCTAutorouteSegments(autorouteSegments, dctType, DCTSegmentCARSAMType)
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Applies the AORRA type when at least one end lies below latitude 30 and the route crosses
    ''' longitude -30 in either direction.
    ''' </summary>
    Private Sub CreateAORRADCTAutorouteSegments(autorouteSegments As Dictionary(Of String, clsAutoRouteSegment), dctType As DCTSegmentType)
        Dim CreateDCT As Boolean = False
        Try
            If Me.AutorouteStartData.Cancelled Then Exit Sub
            If CheckAORRAEastbound(Me.AutorouteStartData) OrElse CheckAORRAWestbound(Me.AutorouteStartData) Then CreateDCT = True
            If CreateDCT Then
                Me.CreateAreaDCTAutorouteSegments(autorouteSegments, dctType, DCTSegmentAORRAType)
            End If

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Applies the CANADA type only when both ends are north of the equator and one of the CANADA
    ''' longitude rules holds.
    ''' </summary>
    Private Sub CreateCANADADCTAutorouteSegments(autorouteSegments As Dictionary(Of String, clsAutoRouteSegment), dctType As DCTSegmentType)
        Dim CreateDCT As Boolean = False
        Try
            If Me.AutorouteStartData.Cancelled Then Exit Sub
            If CheckCANADAEastbound(Me.AutorouteStartData) OrElse CheckCANADAWestbound(Me.AutorouteStartData) Then CreateDCT = True
            If CreateDCT Then
                Me.CreateAreaDCTAutorouteSegments(autorouteSegments, dctType, DCTSegmentCANADAType)
            End If

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Works out the increase since the previous call. Example: with SegmentCount 120 and 150
    ''' segments now present it reports 30 added, then stores 150 for the next call. The subtraction
    ''' overwrites SegmentCount before it is reset, so the two assignments must stay in this order.
    ''' </summary>
    Private Sub ReportNumberOfSegmentsAdded(Text As String)
        Me.SegmentCount = Me.AutorouteStartData.AutoRouteSegments.Count - Me.SegmentCount
        RaiseEvent Autoroute_Action(Text & ": " & Me.SegmentCount.ToString & " segments added")
        Me.SegmentCount = Me.AutorouteStartData.AutoRouteSegments.Count
    End Sub

    ''' <summary>
    ''' Converts every edge returned for the type into an autoroute segment. GetARSegment returns
    ''' Nothing for edges outside the limits or the course window, and AddAutorouteSegment drops
    ''' those without notice. Area is used only in the progress text.
    ''' </summary>
    Public Sub CreateAreaDCTAutorouteSegments(autorouteSegments As Dictionary(Of String, clsAutoRouteSegment), dctType As DCTSegmentType, Area As String)
        Dim listout As List(Of DCTEdge)
        Try
            If Me.AutorouteStartData.Cancelled Then Exit Sub
            If AutorouteShared.RaiseActionEvents Then RaiseEvent Autoroute_Action(String.Format("Creating autoroutesegments from {0} DCT Tracks", Area))
            ' The repository result is materialised once, so the loop below works on a fixed list.
            listout = Me.GetDCTSegmentsWithinLimits(dctType, Me.AutorouteStartData).ToList
            If listout IsNot Nothing Then
                For Each segment In listout
                    If segment IsNot Nothing Then
                        Dim ARSegment As clsAutoRouteSegment = Me.GetARSegment(segment)
                        Me.AddAutorouteSegment(autorouteSegments, ARSegment)
                    End If
                Next
            End If
        Catch exe As Exception
            Throw New Exception(exe.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' APT-category types with both ADEP and DEST known use the airport query, which also takes the
    ''' ADEP and DEST ids; every other case uses the general query. Both are bounded by the request
    ''' flight level and the OrigBLPos and OrigTRPos coordinates.
    ''' </summary>
    Private Function GetDCTSegmentsWithinLimits(dctType As DCTSegmentType, AutorouteStartData As clsAutorouteStartData) As IEnumerable(Of DCTEdge)
        If dctType.Category.CategoryName = DCTSegmentAPTCategory AndAlso AutorouteStartData.ADEP IsNot Nothing AndAlso AutorouteStartData.DEST IsNot Nothing Then
            Return Me.NavRepo.GetAirportDCTSegmentsWithinLimits(dctType, AutorouteStartData.Flightlevel, AutorouteStartData.ADEP.Id, AutorouteStartData.DEST.Id, AutorouteStartData.OrigBLPos.Latitude, AutorouteStartData.OrigBLPos.Longitude, AutorouteStartData.OrigTRPos.Latitude, AutorouteStartData.OrigTRPos.Longitude)
        Else
            Return Me.NavRepo.GetDCTSegmentsWithinLimits(dctType, AutorouteStartData.Flightlevel, AutorouteStartData.OrigBLPos.Latitude, AutorouteStartData.OrigBLPos.Longitude, AutorouteStartData.OrigTRPos.Latitude, AutorouteStartData.OrigTRPos.Longitude)
        End If
    End Function
    ''' <summary>
    ''' NAT edges are used when the helper judges the flight NAT eastbound or westbound, or when
    ''' ADEP or DEST lies in a FIR starting with BG, BI or LPPO. Each converted segment that crosses
    ''' a NAT track is left out and reported instead.
    ''' </summary>
    Public Sub CreateNATDCTAutorouteSegments(dctType As DCTSegmentType, autorouteSegments As Dictionary(Of String, clsAutoRouteSegment))
        Dim CreateDCT As Boolean = False
        Dim listout As List(Of DCTEdge)
        Try
            If Me.AutorouteStartData.Cancelled Then Exit Sub
            ' Because OrElse short-circuits, the FIR prefix test runs only when both NAT direction
            ' checks return False.
            If Me.AutorouteNAVDataHelperInstance.CheckNATEastbound(Me.AutorouteStartData) OrElse Me.AutorouteNAVDataHelperInstance.CheckNATWestbound(Me.AutorouteStartData) OrElse AdepOrDestInBGOrBIOrLPPO(AutorouteStartData) Then CreateDCT = True

            If CreateDCT Then
                If AutorouteShared.RaiseActionEvents Then RaiseEvent Autoroute_Action("Creating autoroutesegments from NAT DCT Tracks")
                listout = Me.GetDCTSegmentsWithinLimits(dctType, Me.AutorouteStartData).ToList
                If listout IsNot Nothing Then
                    For Each segment In listout
                        If segment IsNot Nothing Then
                            Dim ARSegment As clsAutoRouteSegment = Me.GetARSegment(segment)
                            If ARSegment IsNot Nothing Then
                                If ARSegmentIntersectsWithNATTracks(ARSegment, Me.AutorouteStartData) Then
                                    ' The ARSegment intersects with a NAT track so we should not add it. It should be generated by the CreateNATAutorouteSegments
                                    If AutorouteShared.RaiseActionEvents Then RaiseEvent Autoroute_Action("AutorouteSegment: " & ARSegment.Id & " intersects with NAT Track")
                                Else
                                    ' Segment does not intersect with N-track, so right to add it
                                    AddAutorouteSegment(autorouteSegments, ARSegment)
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        Catch exe As Exception
            Throw New Exception(exe.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' With UseNATTracks, an intersecting segment is still accepted when it connects to a track or
    ''' joins the first or last track, so only crossings without such a link are rejected. With
    ''' UseOppositeNATTracks any intersection rejects it. UseNATTracks is tested first, and with
    ''' neither flag set the function falls through and returns the Boolean default, False.
    ''' </summary>
    Private Function ARSegmentIntersectsWithNATTracks(ARSegment As clsAutoRouteSegment, AutorouteStartData As clsAutorouteStartData) As Boolean
        Try
            If AutorouteStartData.UseNATTracks Then
                If AutorouteSegmentsFactory.DoesNATTrackIntersectWithARSegment(AutorouteStartData, ARSegment) Then
                    If AutorouteSegmentsFactory.DoesARSegmentConnectWithNATTrack(AutorouteStartData, ARSegment) OrElse AutorouteSegmentsFactory.DoesARSegmentJoinFirstOrLastNATTrack(AutorouteStartData, ARSegment) Then
                        Return False
                    End If
                    Return True
                Else
                    Return False
                End If
            ElseIf AutorouteStartData.UseOppositeNATTracks Then
                If AutorouteSegmentsFactory.DoesOppositeNATTrackIntersectWithDCTSegment(AutorouteStartData, ARSegment) Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Tests the FIR prefixes of ADEP first, then of DEST. A Nothing ADEP, DEST or FIR raises an
    ''' exception, which is rewrapped rather than turned into False.
    ''' </summary>
    Private Function AdepOrDestInBGOrBIOrLPPO(AutorouteStartData As clsAutorouteStartData) As Boolean
        Try
            If AutorouteStartData.ADEP.FIR.StartsWith("BG") OrElse AutorouteStartData.ADEP.FIR.StartsWith("BI") OrElse AutorouteStartData.ADEP.FIR.StartsWith("LPPO") Then
                Return True
            Else
                If AutorouteStartData.DEST.FIR.StartsWith("BG") OrElse AutorouteStartData.DEST.FIR.StartsWith("BI") OrElse AutorouteStartData.DEST.FIR.StartsWith("LPPO") Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first two characters of FIR as a prefix of airport Ids. Edges are kept only if they
    ''' leave ADEP or reach DEST, depending on which of the two ids share the prefix, and only if
    ''' they pass CheckFlightlevelDistanceToDest.
    ''' </summary>
    Public Sub CreateAPTDCTAutorouteSegments(autorouteSegments As Dictionary(Of String, clsAutoRouteSegment), dctType As DCTSegmentType, FIR As String)
        Dim CreateDCT As Boolean = False
        Dim FIRSTR As String
        Dim listout As List(Of DCTEdge)
        Try
            If Me.AutorouteStartData.Cancelled Then Exit Sub
            ' Example: FIR "ABCD" gives the prefix "AB"; a FIR shorter than two characters is used
            ' whole.
            If FIR.Length >= 2 Then
                FIRSTR = FIR.Substring(0, 2)
            Else
                FIRSTR = FIR
            End If
            If AutorouteShared.RaiseActionEvents Then RaiseEvent Autoroute_Action("APTStartID:  " & FIRSTR)
            If Me.AutorouteStartData.ADEP.Id.StartsWith(FIRSTR) OrElse Me.AutorouteStartData.DEST.Id.StartsWith(FIRSTR) Then
                CreateDCT = True
                If AutorouteShared.RaiseActionEvents Then RaiseEvent Autoroute_Action("LoadAPTDCTOk: True")
            End If
            If CreateDCT Then
                If AutorouteShared.RaiseActionEvents Then RaiseEvent Autoroute_Action("Creating autoroutesegments from " & FIR & "APT DCT Tracks")
                ' Both match: keep edges leaving ADEP or arriving at DEST. Only ADEP: keep edges
                ' leaving ADEP. Only DEST: keep edges arriving at DEST. CreateDCT is True only
                ' when one id matched, so one of these branches always assigns listout.
                If Me.AutorouteStartData.ADEP.Id.StartsWith(FIRSTR) AndAlso Me.AutorouteStartData.DEST.Id.StartsWith(FIRSTR) Then
                    If AutorouteShared.RaiseActionEvents Then RaiseEvent Autoroute_Action("ADEP AND DEST starts with: " & FIRSTR)
                    ' Edges with no airport at the relevant end are excluded by the IsNot Nothing
                    ' tests before the identifiers are compared.
                    listout = Me.GetDCTSegmentsWithinLimits(dctType, Me.AutorouteStartData).Where(Function(d) (d.FromAirport IsNot Nothing AndAlso d.FromAirport.Identifier = Me.AutorouteStartData.ADEP.Id) OrElse (d.ToAirport IsNot Nothing AndAlso d.ToAirport.Identifier = Me.AutorouteStartData.DEST.Id)).ToList()
                ElseIf Me.AutorouteStartData.ADEP.Id.StartsWith(FIRSTR) Then
                    If AutorouteShared.RaiseActionEvents Then RaiseEvent Autoroute_Action("ADEP starts with: " & FIRSTR)
                    listout = Me.GetDCTSegmentsWithinLimits(dctType, Me.AutorouteStartData).Where(Function(d) d.FromAirport IsNot Nothing AndAlso d.FromAirport.Identifier = Me.AutorouteStartData.ADEP.Id).ToList()
                ElseIf Me.AutorouteStartData.DEST.Id.StartsWith(FIRSTR) Then
                    If AutorouteShared.RaiseActionEvents Then RaiseEvent Autoroute_Action("DEST starts with: " & FIRSTR)
                    listout = Me.GetDCTSegmentsWithinLimits(dctType, Me.AutorouteStartData).Where(Function(d) d.ToAirport IsNot Nothing AndAlso d.ToAirport.Identifier = Me.AutorouteStartData.DEST.Id).ToList()
                End If
                If listout IsNot Nothing Then
                    For Each segment In listout
                        If segment IsNot Nothing AndAlso Me.CheckFlightlevelDistanceToDest(segment, Me.AutorouteStartData) Then
                            Dim ARSegment As clsAutoRouteSegment = Me.GetARSegment(segment)
                            Me.AddAutorouteSegment(autorouteSegments, ARSegment)
                        End If
                    Next
                End If
            End If
        Catch exe As Exception
            Throw New Exception(exe.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Takes every edge of the type within limits and keeps those passing
    ''' CheckFlightlevelDistanceToDest; FIR appears only in the progress text.
    ''' </summary>
    Public Sub CreateFIRDCTAutorouteSegments(autorouteSegments As Dictionary(Of String, clsAutoRouteSegment), dctType As DCTSegmentType, FIR As String)
        Dim listout As List(Of DCTEdge)
        Try
            If Me.AutorouteStartData.Cancelled Then Exit Sub
            If AutorouteShared.RaiseActionEvents Then RaiseEvent Autoroute_Action("Creating autoroutesegments from " & FIR & "FIR DCT Tracks")
            listout = Me.GetDCTSegmentsWithinLimits(dctType, Me.AutorouteStartData).ToList()
            For Each segment In listout
                If segment IsNot Nothing AndAlso Me.CheckFlightlevelDistanceToDest(segment, Me.AutorouteStartData) Then
                    Dim ARSegment As clsAutoRouteSegment = Me.GetARSegment(segment)
                    Me.AddAutorouteSegment(autorouteSegments, ARSegment)
                End If
            Next
        Catch exe As Exception
            Throw New Exception(exe.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Applies only to edges whose DCT type lists a FIR starting with LI or LM. Such an edge is
    ''' rejected when its end point is closer to DEST than Flightlevel × 0.2, or when five times
    ''' that distance is below the edge's LowerFl. Example: Flightlevel 350 gives a limit of 70, so
    ''' an end point 60 away is rejected; at 80 away the second test compares 400 with LowerFl and
    ''' rejects the edge if LowerFl is 410. Distances are in the unit GCDistanceTo returns.
    ''' </summary>
    Private Function CheckFlightlevelDistanceToDest(dctSegment As DCTEdge, autorouteStartData As clsAutorouteStartData) As Boolean
        If ShouldApplyFlightlevelDistanceToDestCheck(dctSegment) Then
            ' CalculateDistance returns 0 when a position is Nothing, so with a positive
            ' Flightlevel such an edge is rejected here.
            If CalculateDistance(dctSegment.To.Position, autorouteStartData.DEST.Position) < autorouteStartData.Flightlevel * 0.2 Then Return False
            Dim ldist As Double = CalculateDistance(dctSegment.To.Position, autorouteStartData.DEST.Position)
            ' ldist * 500 / 100 equals ldist × 5; the edge's LowerFl must not exceed that value.
            If ldist * 500 / 100 < dctSegment.LowerFl Then Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' True when any FIR of the edge's DCT type matches the prefix list; an empty FIRList gives
    ''' False, so the check is skipped for that edge.
    ''' </summary>
    Private Function ShouldApplyFlightlevelDistanceToDestCheck(dctSegment As DCTEdge) As Boolean
        If dctSegment.DCTType.FIRList.Any(Function(f) ShouldApplyFlightlevelDistanceToDestCheck(f)) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Prefix match: any code beginning with a listed entry qualifies.
    ''' </summary>
    Private Function ShouldApplyFlightlevelDistanceToDestCheck(firIcaoCode As String) As Boolean
        If Me.GetFlightlevelDistanceToDestFirList().Any(Function(f) firIcaoCode.StartsWith(f)) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Built on first use and reused for the life of the instance; holds the FIR prefixes for which
    ''' the distance-to-destination check is applied.
    ''' </summary>
    Private FlightlevelDistanceToDestFirList As List(Of String)
    Private Function GetFlightlevelDistanceToDestFirList() As List(Of String)
        If Me.FlightlevelDistanceToDestFirList Is Nothing Then
            Me.FlightlevelDistanceToDestFirList = New List(Of String)({"LI", "LM"})
        End If
        Return Me.FlightlevelDistanceToDestFirList
    End Function

    ''' <summary>
    ''' The three overloads convert whichever argument is not a clsPosition and end in GCDistanceTo.
    ''' Any Nothing argument yields 0 rather than an exception.
    ''' </summary>
    Private Function CalculateDistance(fromPosition As ISphericalCoordinate, toPosition As clsPosition) As Double
        If fromPosition Is Nothing OrElse toPosition Is Nothing Then Return 0

        Dim frompos As New clsPosition(fromPosition.Latitude, fromPosition.Longitude)
        Return Me.CalculateDistance(frompos, toPosition)
    End Function

    Private Function CalculateDistance(fromPosition As clsPosition, toPosition As ISphericalCoordinate) As Double
        If fromPosition Is Nothing OrElse toPosition Is Nothing Then Return 0

        Dim topos As New clsPosition(toPosition.Latitude, toPosition.Longitude)
        Return Me.CalculateDistance(fromPosition, topos)
    End Function

    Private Function CalculateDistance(fromPosition As clsPosition, toPosition As clsPosition) As Double
        If fromPosition Is Nothing OrElse toPosition Is Nothing Then Return 0
        Return fromPosition.GCDistanceTo(toPosition)
    End Function

    ''' <summary>
    ''' Works like the area creators: every edge within limits that passes GetARSegment is added,
    ''' with no flight-level distance check. FIR appears only in the progress text.
    ''' </summary>
    Public Sub CreateVORDCTAutorouteSegments(autorouteSegments As Dictionary(Of String, clsAutoRouteSegment), dctType As DCTSegmentType, FIR As String)
        Dim listout As List(Of DCTEdge)
        Try
            If Me.AutorouteStartData.Cancelled Then Exit Sub
            If AutorouteShared.RaiseActionEvents Then RaiseEvent Autoroute_Action("Creating autoroutesegments from " & FIR & "VOR DCT Tracks")
            listout = Me.GetDCTSegmentsWithinLimits(dctType, Me.AutorouteStartData).ToList
            If listout IsNot Nothing Then
                For Each segment In listout
                    If segment IsNot Nothing Then
                        Dim ARSegment As clsAutoRouteSegment = Me.GetARSegment(segment)
                        Me.AddAutorouteSegment(autorouteSegments, ARSegment)
                    End If
                Next
            End If
        Catch exe As Exception
            Throw New Exception(exe.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when the edge fails IsSegmentWithinLimits or its course falls outside
    ''' ±AutorouteMaxCourseDiff around the course from its start to DEST. Example: a course of 90 to
    ''' DEST gives a window of 30 to 150; an edge heading 100 is kept and one heading 170 is
    ''' dropped. The bounds are not normalised (a course of 20 gives -40 to 80), so any wrap-around
    ''' is left to CourseBetweenMinMax.
    ''' </summary>
    Private Function GetARSegment(segment As DCTEdge) As clsAutoRouteSegment
        Dim startPoint As New clsPosition(segment.From.Position.Latitude, segment.From.Position.Longitude)
        Dim endPoint As New clsPosition(segment.To.Position.Latitude, segment.To.Position.Longitude)

        If Not AutorouteNAVDataHelper.IsSegmentWithinLimits(Me.AutorouteStartData, startPoint, endPoint) Then Return Nothing
        Dim ARSegmentMin, ARSegmentMax As Double
        ARSegmentMin = startPoint.CourseTo(Me.AutorouteStartData.DEST.Position) - Me.AutorouteMaxCourseDiff
        ARSegmentMax = startPoint.CourseTo(Me.AutorouteStartData.DEST.Position) + Me.AutorouteMaxCourseDiff
        ' The course is measured from the edge's own start point, so the window moves with each
        ' edge rather than being fixed at ADEP.
        If startPoint.CourseBetweenMinMax(endPoint, ARSegmentMin, ARSegmentMax) Then
            ' The segment is built from the edge's original From and To points and takes the
            ' request's flight levels, not any level stored on the edge.
            Return Me.CreateDCTAutorouteSegment(segment.From, segment.To, Me.AutorouteStartData.Flightlevel, Me.AutorouteStartData.ATCFlightlevel)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Runs only when the closest departure/arrival pair is at most 50 apart. Every departure point
    ''' is then linked to the closest waypoint for each arrival entry. Returns an empty dictionary
    ''' when the start data, the departure points or the arrival points are missing.
    ''' </summary>
    Public Function CreateShortDistanceDCTAutorouteSegments() As Dictionary(Of String, clsAutoRouteSegment)
        Dim autorouteSegments As New Dictionary(Of String, clsAutoRouteSegment)
        If Me.AutorouteStartData Is Nothing OrElse Me.AutorouteStartData.FromItemList Is Nothing OrElse Not Me.AutorouteStartData.FromItemList.Any Then Return autorouteSegments
        If Me.AutorouteStartData.ArrPoints Is Nothing OrElse Not Me.AutorouteStartData.ArrPoints.Any() Then Return autorouteSegments

        Dim shortestDistance As Double = Me.GetShortestDepArrPointDistance(Me.AutorouteStartData.FromItemList, Me.AutorouteStartData.ArrPoints)
        ' GetShortestDepArrPointDistance returns -1 when no pair could be measured; -1 passes this
        ' test, so the loops still run.
        If shortestDistance > 50 Then Return autorouteSegments

        For Each departurePoint In Me.AutorouteStartData.FromItemList
            If departurePoint Is Nothing OrElse departurePoint.Point Is Nothing Then Continue For

            For Each arrivalPoint In Me.AutorouteStartData.ArrPoints
                If String.IsNullOrEmpty(arrivalPoint.Key) OrElse arrivalPoint.Value Is Nothing Then Continue For

                ' The closest waypoint is looked up by the arrival key near its stored position;
                ' arrivals with no match are skipped.
                Dim toItem As SelnoTix.NavigationDatabase.Interfaces.IPoint = Me.FindClosestWaypoint(arrivalPoint.Key, arrivalPoint.Value)
                If toItem Is Nothing Then Continue For

                Dim autorouteSegment As clsAutoRouteSegment = Me.CreateDCTAutorouteSegment(departurePoint.Point, toItem, Me.AutorouteStartData.Flightlevel, Me.AutorouteStartData.ATCFlightlevel)
                ' Duplicate Ids keep the first segment, matching the rule in AddAutorouteSegment.
                If Not autorouteSegments.ContainsKey(autorouteSegment.Id) Then
                    autorouteSegments.Add(autorouteSegment.Id, autorouteSegment)
                End If
            Next
        Next
        Return autorouteSegments
    End Function

    ''' <summary>
    ''' Every DCT segment in this class is built here, so the calculation method and the ASType.DCT
    ''' tag come from one place. The shape is computed at once, so callers receive it already set.
    ''' </summary>
    Public Function CreateDCTAutorouteSegment(fromItem As SelnoTix.NavigationDatabase.Interfaces.IPoint, toItem As SelnoTix.NavigationDatabase.Interfaces.IPoint, flightlevel As Integer, atcFlightlevel As Integer) As clsAutoRouteSegment
        Dim dctSegment As New clsAutoRouteSegment(fromItem, toItem, Me.AutorouteStartData.CalcMethod, flightlevel, atcFlightlevel, ASType.DCT)
        dctSegment.Shape = dctSegment.GetSqlGeographyShape()
        Return dctSegment
    End Function
    Private Function FindClosestWaypoint(identifier As String, position As clsPosition) As SelnoTix.NavigationDatabase.Interfaces.IPoint
        Return Me.AutorouteNAVDataHelperInstance.NAVDataHelperInstance.FindClosestWaypoint(identifier, position, True)
    End Function
    ''' <summary>
    ''' Scans every departure/arrival pair and keeps the smallest great-circle distance. -1 marks
    ''' that no pair has been measured yet, so the first measured distance always replaces it; pairs
    ''' with a Nothing position are skipped.
    ''' </summary>
    Private Function GetShortestDepArrPointDistance(depPointList As List(Of AutorouteDeparturePoint), arrPointList As Dictionary(Of String, clsPosition)) As Double
        If depPointList Is Nothing OrElse Not depPointList.Any() OrElse arrPointList Is Nothing OrElse Not arrPointList.Any() Then Return -1
        Dim shortestDistance As Double = -1
        For Each departure In depPointList
            If departure.Position Is Nothing Then Continue For
            For Each arrPosition In arrPointList.Values
                If arrPosition Is Nothing Then Continue For
                Dim dist As Double = departure.Position.GCDistanceTo(arrPosition)
                If shortestDistance < 0 OrElse dist < shortestDistance Then shortestDistance = dist
            Next
        Next
        Return shortestDistance
    End Function

    ''' <summary>
    ''' AORRA needs only one end below latitude 30 (OrElse), while CARSAM needs both. Westbound here
    ''' means ADEP east of longitude -30 and DEST west of it. Example: ADEP at 20, -10 and DEST at
    ''' 40, -60 is AORRA westbound but not CARSAM westbound, because DEST is above 30.
    ''' </summary>
    Public Shared Function CheckAORRAWestbound(AutorouteStartData As clsAutorouteStartData) As Boolean
        Dim isDirection As Boolean = False
        Dim isInArea As Boolean = False
        Try
            ' Any missing ADEP, DEST or position leaves both flags False, so the check returns
            ' False instead of failing.
            If AutorouteStartData.ADEP IsNot Nothing AndAlso AutorouteStartData.ADEP.Position IsNot Nothing AndAlso AutorouteStartData.DEST IsNot Nothing AndAlso AutorouteStartData.DEST.Position IsNot Nothing Then
                If AutorouteStartData.ADEP.Position.Latitude < 30 OrElse AutorouteStartData.DEST.Position.Latitude < 30 Then isInArea = True
                If isInArea AndAlso AutorouteStartData.ADEP.Position.Longitude > -30 AndAlso AutorouteStartData.DEST.Position.Longitude < -30 Then isDirection = True
            End If
        Catch ex As Exception
            Throw New Exception("clsAutoRoute - CheckAORRAWestbound", ex)
        End Try
        Return isDirection
    End Function

    ''' <summary>
    ''' Mirror of the westbound check: ADEP west of -30 and DEST east of it. Points exactly on -30
    ''' match neither direction.
    ''' </summary>
    Public Shared Function CheckAORRAEastbound(AutorouteStartData As clsAutorouteStartData) As Boolean
        Dim isDirection As Boolean = False
        Dim isInArea As Boolean = False
        Try
            If AutorouteStartData.ADEP IsNot Nothing AndAlso AutorouteStartData.ADEP.Position IsNot Nothing AndAlso AutorouteStartData.DEST IsNot Nothing AndAlso AutorouteStartData.DEST.Position IsNot Nothing Then
                If AutorouteStartData.ADEP.Position.Latitude < 30 OrElse AutorouteStartData.DEST.Position.Latitude < 30 Then isInArea = True
                If isInArea AndAlso AutorouteStartData.ADEP.Position.Longitude < -30 AndAlso AutorouteStartData.DEST.Position.Longitude > -30 Then isDirection = True
            End If
        Catch ex As Exception
            Throw New Exception("clsAutoRoute - CheckAORRAEastbound", ex)
        End Try
        Return isDirection
    End Function

    ''' <summary>
    ''' Both ends must be below latitude 30, then the same -30 crossing from east to west as in the
    ''' AORRA westbound check.
    ''' </summary>
    Public Shared Function CheckCARSAMWestbound(AutorouteStartData As clsAutorouteStartData) As Boolean
        Dim isDirection As Boolean = False
        Dim isInArea As Boolean = False
        Try
            If AutorouteStartData.ADEP IsNot Nothing AndAlso AutorouteStartData.ADEP.Position IsNot Nothing AndAlso AutorouteStartData.DEST IsNot Nothing AndAlso AutorouteStartData.DEST.Position IsNot Nothing Then
                If AutorouteStartData.ADEP.Position.Latitude < 30 AndAlso AutorouteStartData.DEST.Position.Latitude < 30 Then isInArea = True
                If isInArea AndAlso AutorouteStartData.ADEP.Position.Longitude > -30 AndAlso AutorouteStartData.DEST.Position.Longitude < -30 Then isDirection = True
            End If
        Catch ex As Exception
            Throw New Exception("clsAutoRoute - CheckCARSAMWestbound", ex)
        End Try
        Return isDirection
    End Function

    ''' <summary>
    ''' Both ends below latitude 30, with ADEP west of -30 and DEST east of it.
    ''' </summary>
    Public Shared Function CheckCARSAMEastbound(AutorouteStartData As clsAutorouteStartData) As Boolean
        Dim isDirection As Boolean = False
        Dim isInArea As Boolean = False
        Try
            If AutorouteStartData.ADEP IsNot Nothing AndAlso AutorouteStartData.ADEP.Position IsNot Nothing AndAlso AutorouteStartData.DEST IsNot Nothing AndAlso AutorouteStartData.DEST.Position IsNot Nothing Then
                If AutorouteStartData.ADEP.Position.Latitude < 30 AndAlso AutorouteStartData.DEST.Position.Latitude < 30 Then isInArea = True
                If isInArea AndAlso AutorouteStartData.ADEP.Position.Longitude < -30 AndAlso AutorouteStartData.DEST.Position.Longitude > -30 Then isDirection = True
            End If
        Catch ex As Exception
            Throw New Exception("clsAutoRoute - CheckCARSAMEastbound", ex)
        End Try
        Return isDirection
    End Function

    ''' <summary>
    ''' Both ends below latitude 30, crossing longitude 80 from east to west. Example: ADEP at
    ''' longitude 100 and DEST at 60 returns True.
    ''' </summary>
    Public Shared Function CheckIORRAWestbound(AutorouteStartData As clsAutorouteStartData) As Boolean
        Dim isDirection As Boolean = False
        Dim isInArea As Boolean = False
        Try
            If AutorouteStartData.ADEP IsNot Nothing AndAlso AutorouteStartData.ADEP.Position IsNot Nothing AndAlso AutorouteStartData.DEST IsNot Nothing AndAlso AutorouteStartData.DEST.Position IsNot Nothing Then
                If AutorouteStartData.ADEP.Position.Latitude < 30 AndAlso AutorouteStartData.DEST.Position.Latitude < 30 Then isInArea = True
                If isInArea AndAlso AutorouteStartData.ADEP.Position.Longitude > 80 AndAlso AutorouteStartData.DEST.Position.Longitude < 80 Then isDirection = True
            End If
        Catch ex As Exception
            Throw New Exception("clsAutoRoute - CheckIORRAWestbound", ex)
        End Try
        Return isDirection
    End Function

    ''' <summary>
    ''' Both ends below latitude 30, with ADEP west of longitude 80 and DEST east of it; a longitude
    ''' of exactly 80 matches neither direction.
    ''' </summary>
    Public Shared Function CheckIORRAEastbound(AutorouteStartData As clsAutorouteStartData) As Boolean
        Dim isDirection As Boolean = False
        Dim isInArea As Boolean = False
        Try
            If AutorouteStartData.ADEP IsNot Nothing AndAlso AutorouteStartData.ADEP.Position IsNot Nothing AndAlso AutorouteStartData.DEST IsNot Nothing AndAlso AutorouteStartData.DEST.Position IsNot Nothing Then
                If AutorouteStartData.ADEP.Position.Latitude < 30 AndAlso AutorouteStartData.DEST.Position.Latitude < 30 Then isInArea = True
                If isInArea AndAlso AutorouteStartData.ADEP.Position.Longitude < 80 AndAlso AutorouteStartData.DEST.Position.Longitude > 80 Then isDirection = True
            End If
        Catch ex As Exception
            Throw New Exception("clsAutoRoute - CheckIORRAEastbound", ex)
        End Try
        Return isDirection
    End Function

    ''' <summary>
    ''' Both ends must be north of the equator. Returns True when both longitudes are positive and
    ''' ADEP's is smaller than DEST's, or when ADEP's is positive and DEST's negative. Example: ADEP
    ''' 140, DEST -120 returns True. A longitude of exactly 0 satisfies neither branch.
    ''' </summary>
    Public Shared Function CheckNPACWestbound(AutorouteStartData As clsAutorouteStartData) As Boolean
        Dim isDirection As Boolean = False
        Dim isInArea As Boolean = False
        Try
            If AutorouteStartData.ADEP IsNot Nothing AndAlso AutorouteStartData.ADEP.Position IsNot Nothing AndAlso AutorouteStartData.DEST IsNot Nothing AndAlso AutorouteStartData.DEST.Position IsNot Nothing Then
                If AutorouteStartData.ADEP.Position.Latitude > 0 AndAlso AutorouteStartData.DEST.Position.Latitude > 0 Then isInArea = True
                If isInArea Then
                    If (AutorouteStartData.ADEP.Position.Longitude > 0 AndAlso AutorouteStartData.DEST.Position.Longitude > 0 AndAlso AutorouteStartData.ADEP.Position.Longitude < AutorouteStartData.DEST.Position.Longitude) OrElse (AutorouteStartData.ADEP.Position.Longitude > 0 AndAlso AutorouteStartData.DEST.Position.Longitude < 0) Then
                        isDirection = True
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception("clsAutoRoute - CheckNPACWestbound", ex)
        End Try
        Return isDirection
    End Function

    ''' <summary>
    ''' Both ends must be north of the equator. Returns True when both longitudes are positive and
    ''' ADEP's is larger, or when ADEP's is negative and DEST's positive. Example: ADEP -120, DEST
    ''' 140 returns True.
    ''' </summary>
    Public Shared Function CheckNPACEastbound(AutorouteStartData As clsAutorouteStartData) As Boolean
        Dim isDirection As Boolean = False
        Dim isInArea As Boolean = False
        Try
            If AutorouteStartData.ADEP IsNot Nothing AndAlso AutorouteStartData.ADEP.Position IsNot Nothing AndAlso AutorouteStartData.DEST IsNot Nothing AndAlso AutorouteStartData.DEST.Position IsNot Nothing Then
                If AutorouteStartData.ADEP.Position.Latitude > 0 AndAlso AutorouteStartData.DEST.Position.Latitude > 0 Then isInArea = True
                If isInArea Then
                    If (AutorouteStartData.ADEP.Position.Longitude > 0 AndAlso AutorouteStartData.DEST.Position.Longitude > 0 AndAlso AutorouteStartData.ADEP.Position.Longitude > AutorouteStartData.DEST.Position.Longitude) OrElse (AutorouteStartData.ADEP.Position.Longitude < 0 AndAlso AutorouteStartData.DEST.Position.Longitude > 0) Then
                        isDirection = True
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception("clsAutoRoute - CheckNPACEastbound", ex)
        End Try
        Return isDirection
    End Function

    ''' <summary>
    ''' Both ends must be below latitude 30. Returns True when both longitudes are positive with
    ''' ADEP's larger, or when ADEP's is positive and DEST's negative. Example: ADEP 150, DEST 120
    ''' returns True.
    ''' </summary>
    Public Shared Function CheckSPACWestbound(AutorouteStartData As clsAutorouteStartData) As Boolean
        Dim isDirection As Boolean = False
        Dim isInArea As Boolean = False
        Try
            If AutorouteStartData.ADEP IsNot Nothing AndAlso AutorouteStartData.ADEP.Position IsNot Nothing AndAlso AutorouteStartData.DEST IsNot Nothing AndAlso AutorouteStartData.DEST.Position IsNot Nothing Then
                If AutorouteStartData.ADEP.Position.Latitude < 30 AndAlso AutorouteStartData.DEST.Position.Latitude < 30 Then isInArea = True
                If isInArea Then
                    If (AutorouteStartData.ADEP.Position.Longitude > 0 AndAlso AutorouteStartData.DEST.Position.Longitude > 0 AndAlso AutorouteStartData.ADEP.Position.Longitude > AutorouteStartData.DEST.Position.Longitude) OrElse (AutorouteStartData.ADEP.Position.Longitude > 0 AndAlso AutorouteStartData.DEST.Position.Longitude < 0) Then
                        isDirection = True
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception("clsAutoRoute - CheckSPACWestbound", ex)
        End Try
        Return isDirection
    End Function

    ''' <summary>
    ''' Both ends must be below latitude 30. Returns True when both longitudes are positive with
    ''' ADEP's smaller, or when ADEP's is negative and DEST's positive. Example: ADEP 120, DEST 150
    ''' returns True.
    ''' </summary>
    Public Shared Function CheckSPACEastbound(AutorouteStartData As clsAutorouteStartData) As Boolean
        Dim isDirection As Boolean = False
        Dim isInArea As Boolean = False
        Try
            If AutorouteStartData.ADEP IsNot Nothing AndAlso AutorouteStartData.ADEP.Position IsNot Nothing AndAlso AutorouteStartData.DEST IsNot Nothing AndAlso AutorouteStartData.DEST.Position IsNot Nothing Then
                If AutorouteStartData.ADEP.Position.Latitude < 30 AndAlso AutorouteStartData.DEST.Position.Latitude < 30 Then isInArea = True
                If isInArea Then
                    If (AutorouteStartData.ADEP.Position.Longitude > 0 AndAlso AutorouteStartData.DEST.Position.Longitude > 0 AndAlso AutorouteStartData.ADEP.Position.Longitude < AutorouteStartData.DEST.Position.Longitude) OrElse (AutorouteStartData.ADEP.Position.Longitude < 0 AndAlso AutorouteStartData.DEST.Position.Longitude > 0) Then
                        isDirection = True
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception("clsAutoRoute - CheckSPACEastbound", ex)
        End Try
        Return isDirection
    End Function

    ''' <summary>
    ''' Both ends must be north of the equator. When ADEP is west and DEST east of the prime
    ''' meridian, ADEP must lie strictly between -180 and -90: ADEP -120 with DEST 150 returns True,
    ''' ADEP -70 with DEST 10 returns False. When both are west, ADEP must be east of DEST.
    ''' </summary>
    Public Shared Function CheckCANADAWestbound(AutorouteStartData As clsAutorouteStartData) As Boolean
        Dim isDirection As Boolean = False
        Dim isInArea As Boolean = False
        Try
            If AutorouteStartData.ADEP IsNot Nothing AndAlso AutorouteStartData.ADEP.Position IsNot Nothing AndAlso AutorouteStartData.DEST IsNot Nothing AndAlso AutorouteStartData.DEST.Position IsNot Nothing Then
                If AutorouteStartData.ADEP.Position.Latitude > 0 AndAlso AutorouteStartData.DEST.Position.Latitude > 0 Then isInArea = True
                If isInArea Then
                    If AutorouteStartData.ADEP.Position.Longitude < 0 AndAlso AutorouteStartData.DEST.Position.Longitude > 0 Then
                        If AutorouteStartData.ADEP.Position.Longitude > -180 AndAlso AutorouteStartData.ADEP.Position.Longitude < -90 Then
                            isDirection = True
                        End If
                    ElseIf AutorouteStartData.ADEP.Position.Longitude < 0 AndAlso AutorouteStartData.DEST.Position.Longitude < 0 AndAlso AutorouteStartData.ADEP.Position.Longitude > AutorouteStartData.DEST.Position.Longitude Then
                        isDirection = True
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception("clsAutoRoute - CheckCANADAWestbound", ex)
        End Try
        Return isDirection
    End Function

    ''' <summary>
    ''' Mirror of the westbound check with ADEP and DEST swapped. When ADEP is east of the prime
    ''' meridian, DEST must lie strictly between -180 and -90; for example ADEP 140 with DEST -100
    ''' returns True. When both are west, DEST must be east of ADEP.
    ''' </summary>
    Public Shared Function CheckCANADAEastbound(AutorouteStartData As clsAutorouteStartData) As Boolean
        Dim isDirection As Boolean = False
        Dim isInArea As Boolean = False
        Try
            If AutorouteStartData.ADEP IsNot Nothing AndAlso AutorouteStartData.ADEP.Position IsNot Nothing AndAlso AutorouteStartData.DEST IsNot Nothing AndAlso AutorouteStartData.DEST.Position IsNot Nothing Then
                If AutorouteStartData.ADEP.Position.Latitude > 0 AndAlso AutorouteStartData.DEST.Position.Latitude > 0 Then isInArea = True
                If isInArea Then
                    If AutorouteStartData.DEST.Position.Longitude < 0 AndAlso AutorouteStartData.ADEP.Position.Longitude > 0 Then
                        If AutorouteStartData.DEST.Position.Longitude > -180 AndAlso AutorouteStartData.DEST.Position.Longitude < -90 Then
                            isDirection = True
                        End If
                    ElseIf AutorouteStartData.DEST.Position.Longitude < 0 AndAlso AutorouteStartData.ADEP.Position.Longitude < 0 AndAlso AutorouteStartData.DEST.Position.Longitude > AutorouteStartData.ADEP.Position.Longitude Then
                        isDirection = True
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception("clsAutoRoute - CheckCANADAWestbound", ex)
        End Try
        Return isDirection
    End Function

End Class
