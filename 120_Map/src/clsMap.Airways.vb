' Draws airway routes onto the map's graphics surface, either from navigation repository entities
' or from clsAirWay objects whose segments are checked before drawing. DrawAirWay walks an
' airway's segments in order, reusing stored results for segments already in DrawnAwySegments and
' otherwise calling CheckSegments, which applies level, closure, CDR, TACAN and great-circle rules
' and appends a point to the current run. A segment whose OneWay is "E" ends a run, and
' DrawAirWaySegments draws each run, picks a pen per segment and records drawn segments and their
' CDR status. The dictionaries DrawnAwySegments, ValidAwySegments and AwySegmentsCDRStatus persist
' across calls, so later airways reuse earlier results.
Imports System.Drawing
Imports SelnoTix.Domain.ASNAV
Imports SelnoTix.Geometry
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.Utility.ASErrorHandling
Imports PPSData
Imports PPSData.FastroutingData
Imports PPSData.FastroutingData.MapData

Partial Public Class clsMap
    Implements IDisposable

#Region "Area Awy Fields"

#End Region

#Region "Properties"
    ''' <summary>
    ''' Backing field for the AirwayLines property; the code here only reads and writes it through
    ''' that property.
    ''' </summary>
    Private _AirwayLines As Concurrent.ConcurrentStack(Of AirwayLine)
#End Region

#Region "Airways Draw"
    ''' <summary>
    ''' Loads airway entities from NavRepo and hands each to DoDrawAirway, logging the count and
    ''' elapsed milliseconds. The filter is a substring test on strAwyList, so an airway is drawn
    ''' whenever its ID occurs anywhere in that string, including inside a longer listed ID.
    ''' </summary>
    Public Sub DrawAWYFromSQL(strAwyList As String)
        Try
            Dim started As Date = Date.Now
            ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Drawing airways from SQL - new method")
            ' The timer restarts after the first log call, so the logged duration covers only the
            ' query and drawing.
            started = Date.Now

            Dim allairways As List(Of SelnoTix.NavigationDatabase.Entity.EAirway)

            ' A null or empty list means every airway in the repository is drawn.
            If String.IsNullOrEmpty(strAwyList) Then
                allairways = NavRepo.Airways.ToList
            Else
                allairways = NavRepo.Airways.Where(Function(a) strAwyList.Contains(a.ID)).ToList
            End If
            ' Airways are drawn one by one in the order the query returned them.
            allairways.ForEach(AddressOf DoDrawAirway)

            ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Finished drawing " & allairways.Count & " airways")
            ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Drawing airways from SQL - new method - Finished: " & (Date.Now - started).TotalMilliseconds.ToString)
        Catch ex As Exception
            ' Any failure is rethrown with the original exception kept as InnerException.
            Throw New Exception("Map - clsMAP", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as DrawAWYFromSQL, but selects airways whose MainId equals the argument and logs
    ''' only the count, not the elapsed time.
    ''' </summary>
    Public Sub DrawAWYByMainIdFromSQL(MainId As Integer)
        Try

            Dim started As Date = Date.Now
            ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Drawing airways from SQL")

            Dim allairways As List(Of SelnoTix.NavigationDatabase.Entity.EAirway) = NavRepo.Airways.Where(Function(a) a.MainId = MainId).ToList
            allairways.ForEach(AddressOf DoDrawAirway)

            ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Finished drawing " & allairways.Count & " airways")

        Catch ex As Exception
            Throw New Exception("Map - clsMAP", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Splits an airway's segments into runs and draws each run; when airway drawing is off in
    ''' ViewHandler it draws nothing and returns True. It returns False only for a TACAN route while
    ''' TACAN loading is off, since DrawAirWaySegments either returns True or throws.
    ''' </summary>
    Public Function DrawAirWay(ByVal airway As clsAirWay, ByVal FilterList As Hashtable) As Boolean
        Dim Points As New List(Of clsAirwaySegmentPoint)
        Dim PtsCalcCol As Integer = 0
        Dim drawHighAwy As Boolean = False
        Dim CanDrawLine As Boolean = True

        Dim Airways As New List(Of List(Of clsAirwaySegmentPoint))

        Try
            If ViewHandler.DrawAirway Then
                If NAVDataHelperInstance.IsTacanRoute(airway.Id) Then
                    If StartData.LoadTacanRoutes = False Then
                        Return False
                    End If
                End If

                ' Upper or lower styling is decided by the first segment alone, which must exist:
                ' MaxFl 240 gives a lower airway, 245 or more an upper one.
                Dim AWS As clsAirWaySegment = airway.AwySegments(0)
                If AWS.MaxFl < 245 Then
                    drawHighAwy = False
                Else
                    drawHighAwy = True
                End If

                For Ctr As Integer = 0 To airway.AwySegments.Count - 1
                    AWS = airway.AwySegments(Ctr)
                    ' A segment already drawn by an earlier airway is not re-checked; its validity
                    ' comes from ValidAwySegments and its CDR state from AwySegmentsCDRStatus.
                    If DrawnAwySegments.ContainsKey(AWS.RecordId) Then ' Airway was drawn see if airway was valid.
                        Dim drawseg As Boolean = AWS.DrawSegment
                        Dim Valid As Boolean
                        If ValidAwySegments.ContainsKey(AWS.RecordId) Then
                            Valid = True
                        Else
                            Valid = False
                        End If
                        Dim Curs As Integer = 0

                        ' A non-numeric course is stored as 0.
                        If IsNumeric(AWS.Curs) Then Curs = AWS.Curs
                        If AwySegmentsCDRStatus.ContainsKey(AWS.RecordId) Then
                            ' PtsCalcCol is not reset per segment, so a segment with no stored
                            ' status keeps the value of the last one that had one.
                            PtsCalcCol = AwySegmentsCDRStatus.Item(AWS.RecordId)
                        End If
                        ' Here the fourth argument is the segment's own DrawSegment flag and the
                        ' seventh its stored validity; CheckSegments fills these slots with Valid
                        ' and Fnd.
                        Points.Add(New clsAirwaySegmentPoint(AWS.PtId, AWS.Position, Curs, drawseg, AWS.OneWay, PtsCalcCol, Valid, AWS.RecordId, AWS.ID))

                        ' OneWay "E" closes the current run, so the next segment starts a separate
                        ' line that is not joined to this one.
                        If AWS.OneWay = "E" Then
                            Airways.Add(Points)
                            Points = New List(Of clsAirwaySegmentPoint)
                        End If
                    Else ' Need to see if airway can be drawn
                        ' CheckSegments gets Airways and Points by reference and may close the run
                        ' and replace Points itself.
                        CheckSegments(Airways, Points, airway, AWS, Ctr, FilterList)
                    End If
                Next

                ' Segments left after the last "E" still form a run of their own.
                If Points.Count > 0 Then
                    Airways.Add(Points)
                    Points = New List(Of clsAirwaySegmentPoint)
                End If

                Dim AwyColor As Color = Colors.AWYColor
                If NAVDataHelperInstance.IsTacanRoute(airway.Id) Then
                    AwyColor = Colors.TACANColor
                End If

                ' Every run is drawn independently with the same colour and upper flag.
                For Each stuff As List(Of clsAirwaySegmentPoint) In Airways
                    Points = stuff
                    If Not DrawAirWaySegments(airway.Id, Points, AwyColor, drawHighAwy) Then CanDrawLine = False
                Next

            End If


            Return CanDrawLine

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)

        End Try

    End Function

    ''' <summary>
    ''' Decides whether segment x of the airway is valid and appends its point to run p, closing the
    ''' run when OneWay is "E". LastAWS is the previous segment unless that one ended a run, so the
    ''' gap check below never spans two runs.
    ''' </summary>
    Private Sub CheckSegments(ByRef Airways As List(Of List(Of clsAirwaySegmentPoint)),
                              ByRef p As List(Of clsAirwaySegmentPoint),
                              ByVal AirWay As clsAirWay,
                              ByVal AWS As clsAirWaySegment,
                              ByVal x As Integer,
                              ByVal FilterList As Hashtable)
        Dim ToNext As Boolean
        Dim Valid As Boolean
        Dim LastAWS As clsAirWaySegment = Nothing
        Dim CDRClosed As Integer = 0
        If x > 0 AndAlso AirWay.AwySegments(x - 1).OneWay <> "E" Then LastAWS = AirWay.AwySegments(x - 1)

        Try
            Valid = True
            ' All checks apply only in Fastrouting mode; in any other mode Valid stays True and
            ' the point is added as valid.
            If StartData.StartUpMode = FastroutingMode.Fastrouting Then
                ' With no filter every segment is checked; with a filter only segments whose ID is
                ' listed are checked, and the rest pass unchecked.
                If FilterList Is Nothing OrElse (FilterList IsNot Nothing AndAlso FilterList.Contains(AWS.ID)) Then
                    If x < AirWay.AwySegments.Count - 1 Then
                        ' When the next segment has a lower non-zero Number than this one, its
                        ' level band and cruise table are used instead: current Number 5 and next
                        ' Number 3 means the next segment's MinFl and MaxFl are compared with the
                        ' flight level.
                        If AirWay.AwySegments(x + 1).Number <> 0 AndAlso AWS.Number <> 0 AndAlso AirWay.AwySegments(x + 1).Number < AWS.Number Then
                            If AirWay.AwySegments(x + 1).MinFl > StartData.FlightLevel OrElse AirWay.AwySegments(x + 1).MaxFl < StartData.FlightLevel Then
                                Valid = False
                            End If

                            AddAwySegmentToCruiseTable(AirWay.AwySegments(x + 1).CruiseTable, AirWay.AwySegments(x + 1).PtId)
                        Else
                            If AWS.MinFl > StartData.FlightLevel OrElse AWS.MaxFl < StartData.FlightLevel Then
                                Valid = False
                            End If

                            AddAwySegmentToCruiseTable(AWS.CruiseTable, AWS.PtId)
                        End If
                    Else
                        If AWS.MinFl > StartData.FlightLevel OrElse AWS.MaxFl < StartData.FlightLevel Then
                            Valid = False
                        End If

                        AddAwySegmentToCruiseTable(AWS.CruiseTable, AWS.PtId)

                    End If

                    ' Closed "C" always invalidates; "W" invalidates only when weekend routes are
                    ' not drawn.
                    If AWS.Closed = "C" Then
                        Valid = False
                    End If

                    If StartData.DrawWeekendRoutes = False AndAlso AWS.Closed = "W" Then
                        Valid = False
                    End If

                    Dim newpt As String
                    ' The to-point is the next segment's point, or an empty string for the last
                    ' segment.
                    If x < AirWay.AwySegments.Count - 1 Then
                        newpt = AirWay.AwySegments(x + 1).PtId
                    Else
                        newpt = ""
                    End If

                    ' A CDRClosed of -9 triggers the calculation; CDRClosure returns only -1, 0,
                    ' 2, 4 or 5, so the result written back below sends any later call for this
                    ' segment to the Else branch.
                    If AWS.CDRClosed = -9 Then
                        Dim oldpt As String = newpt
                        ' newpt is passed by reference and may be replaced by the matching CDR
                        ' record's To_Point_Id.
                        CDRClosed = CDRClosure(StartData.ADEP, StartData.DEST, StartData.STDDate, AWS, newpt, StartData.FlightLevel, StartData.StartUpMode, StartData.LoadTacanRoutes, StartData.OrigBLPos, StartData.OrigTRPos, StartData.DrawWeekendRoutes, StartData.Speed, StartData.CDR2Closed)

                        If CDRClosed = -1 AndAlso oldpt <> newpt Then
                            ToNext = True
                        End If

                        If ToNext Then
                            CDRClosed = -1
                        End If

                        If ToNext Then
                            If oldpt = newpt Then
                                ToNext = False
                            End If

                        End If

                        ' -1 means the CDR is closed for this flight, which invalidates the
                        ' segment.
                        If CDRClosed = -1 Then
                            Valid = False
                        End If

                        AWS.CDRClosed = CDRClosed

                        ' Only the first status computed for a RecordId is kept; later values
                        ' never overwrite it.
                        If AwySegmentsCDRStatus.ContainsKey(AWS.RecordId) = False Then
                            AwySegmentsCDRStatus.Add(AWS.RecordId, CDRClosed)
                        End If

                    Else
                        CDRClosed = AWS.CDRClosed
                        If CDRClosed = -1 Then
                            Valid = False
                        End If

                    End If

                    ' OneWay "X" always marks the segment invalid.
                    If AWS.OneWay = "X" Then
                        Valid = False
                    End If

                    If Valid = True Then
                        ' Unless other levels are allowed, the segment's own level band is checked
                        ' again, which matters when the earlier check used the next segment's
                        ' band.
                        If PPSData.FastroutingData.AWYData.OtherLevels = False Then
                            If AWS.MinFl > StartData.FlightLevel OrElse AWS.MaxFl < StartData.FlightLevel Then
                                Valid = False
                            End If
                        End If
                    End If

                    If Valid = True Then
                        ' TACAN segments are rejected when TACAN routes are not loaded.
                        If StartData.LoadTacanRoutes = False AndAlso NAVDataHelperInstance.IsTacanRoute(AWS.ID) Then
                            Valid = False
                        End If
                    End If

                    If Valid = True Then
                        If StartData.ADEP IsNot Nothing AndAlso StartData.DEST IsNot Nothing Then
                            ' With both airports known, the segment must lie within the
                            ' great-circle buffer between departure and destination.
                            If Not GCDistFromGCTrackLessThanBuffer(AWS.Position, StartData.ADEP.Position, StartData.DEST.Position, StartData.OrigBLPos, StartData.OrigTRPos, StartData.GCRouteDistanceBuffer, StartData.GCRouteDistance) Then
                                Valid = False
                            End If
                        End If
                    End If

                    ' Disconnected Airways
                    If LastAWS IsNot Nothing Then
                        ' A jump of more than 500 distance units from the previous segment marks
                        ' the previous point invalid and hides it, unless the airway is on the
                        ' bypass list; this needs at least two points in the run.
                        If (LastAWS.Position.GCDistanceTo(AWS.Position) > 500) Then
                            If p.Count > 1 Then
                                p.Item(p.Count - 1).Valid = False

                                If PPSData.FastroutingData.AWYData.Instance(StartData.NAVDataSet).BypassAwyChkList.Contains(AWS.ID) Then
                                    p.Item(p.Count - 1).DrawSegment = True
                                Else
                                    p.Item(p.Count - 1).DrawSegment = False
                                End If
                            End If
                        End If
                    End If
                End If
            End If


            Dim Curs As Integer
            If IsNumeric(AWS.Curs) Then
                Curs = AWS.Curs
            Else
                Curs = 0
            End If

            ' Fnd keeps the real check result, while Valid can be forced True for airways on the
            ' bypass list so they are still drawn.
            Dim Fnd As Boolean
            If Valid Then
                Fnd = True
            Else
                Fnd = False
                If PPSData.FastroutingData.AWYData.Instance(StartData.NAVDataSet).BypassAwyChkList.Contains(AWS.ID) Then
                    Valid = True
                End If
            End If

            ' Only segments that passed the checks go into ValidAwySegments, never those saved by
            ' the bypass list.
            If Fnd = True AndAlso ValidAwySegments.ContainsKey(AWS.RecordId) = False Then
                ValidAwySegments.Add(AWS.RecordId, AWS.ID)
            End If

            ' Valid fills the slot DrawAirWay fills from DrawSegment, so a bypassed segment is
            ' drawn; Fnd fills the validity slot, so it is still drawn red.
            p.Add(New clsAirwaySegmentPoint(AWS.PtId, AWS.Position, Curs, Valid, AWS.OneWay, CDRClosed, Fnd, AWS.RecordId, AWS.ID))

            LastAWS = AWS
            ' After "E" the run is stored and the caller's list reference is replaced by a new
            ' empty list.
            If AWS.OneWay = "E" Then
                Airways.Add(p)
                p = New List(Of clsAirwaySegmentPoint)
                LastAWS = Nothing
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the CDR status code for one segment: 0 for a non-CDR segment or no matching record,
    ''' otherwise -1 closed, 0 open, 2, 4 or 5. When several records match, the last one inside the
    ''' level band sets the result.
    ''' </summary>
    Public Function CDRClosure(ByVal ADEP As clsAPT,
                               ByVal DEST As clsAPT,
                               ByVal STD As Date,
                               ByVal FromSegment As clsAirWaySegment,
                               ByRef ToPkt As String,
                               ByVal Flightlevel As Integer,
                               ByVal StartUpMode As FastroutingMode,
                               ByVal UseTacanRoutes As Boolean,
                               ByVal OrigBLPos As clsPosition,
                               ByVal OrigTRPos As clsPosition,
                               ByVal UseWeekendRoutes As Boolean,
                               ByVal Speed As Integer,
                               ByVal CDR2Closed As Boolean) As Integer
        Dim CDRCheck As Boolean = False
        Dim NewCDRClosed As Integer = 0
        Dim CDRList As List(Of clsCDRData)
        Dim State As String

        Try
            If FromSegment.CDR Then

                CDRList = CDRClosureGetData(ADEP, DEST, STD, FromSegment)
                For Each Cdrd As clsCDRData In CDRList

                    ' A record applies only if the from-point comes before the to-point in its
                    ' route; ToPkt is then set to the record's to-point, which CheckSegments sees
                    ' through newpt.
                    If PointsOnCDR(FromSegment.PtId, ToPkt, Cdrd) Then
                        CDRCheck = True
                    Else
                        CDRCheck = False
                    End If

                    If CDRCheck = True Then
                        If (Cdrd.To_Point_Id <> ToPkt) Then
                            ToPkt = Cdrd.To_Point_Id
                        End If

                        ' The level band is inclusive: flight level 300 matches Min 245 and Max
                        ' 460.
                        If Cdrd.Min <= Flightlevel And Cdrd.Max >= Flightlevel Then
                            ' Category 1 is open, category 2 counts as state 2 when weekend routes
                            ' are used, categories 2 and 3 are closed when CDR2Closed is set, and
                            ' anything else is decided by time.
                            If Cdrd.CDR_Cat = "1" Then
                                State = "1"
                            ElseIf Cdrd.CDR_Cat = "2" And UseWeekendRoutes Then
                                State = "2"
                            ElseIf (Cdrd.CDR_Cat = "2" Or Cdrd.CDR_Cat = "3") And CDR2Closed Then
                                State = "0"
                            Else
                                ' The check time is STD plus the great-circle time from the
                                ' departure airport to this segment at the given speed.
                                Dim Time As Date = STD.AddMinutes(ADEP.Position.GCTimeToPos(FromSegment.Position, Speed))

                                ' With CRAM data and no forced closure, CRAM is applied to each
                                ' CDR segment and the last segment's state wins. In both branches
                                ' a time state of "0" becomes "1", so time checks close a segment
                                ' only through state "3".
                                If Not CDR2Closed AndAlso ExistsCRAMData(Cdrd) Then
                                    For Each C As clsCDRData In NAVDataHelperInstance.GetCDRSegments(ADEP, DEST, Cdrd, Flightlevel, UseTacanRoutes)
                                        ApplyCRAM(C)
                                        State = C.GetState(Time)
                                        If State = "0" Then State = "1"
                                    Next
                                Else
                                    State = Cdrd.GetState(Time)
                                    If State = "0" Then State = "1"
                                End If
                            End If

                            ' States map to codes: "0" or "3" gives -1, "1" gives 0, and "2", "4",
                            ' "5" keep their number; any other state leaves the previous code
                            ' unchanged.
                            If State = "0" Or State = "3" Then
                                NewCDRClosed = -1

                            ElseIf State = "1" Then
                                NewCDRClosed = 0

                            ElseIf State = "2" Then
                                NewCDRClosed = 2

                            ElseIf State = "4" Then
                                NewCDRClosed = 4

                            ElseIf State = "5" Then
                                NewCDRClosed = 5

                            End If
                        End If
                    End If
                Next
            Else
                NewCDRClosed = 0
            End If
            Return NewCDRClosed
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Linear scan of the CRAM list; True as soon as a CRAM entry names the same air route as the
    ''' CDR record.
    ''' </summary>
    Public Function ExistsCRAMData(CDR As clsCDRData) As Boolean
        Try
            For Each C As clsCRAMData In FastroutingData.DataLists.CRAMList
                If C.AirRouteDesignator = CDR.Air_Route_Id Then
                    Return True
                End If
            Next
        Catch ex As Exception
            Throw New Exception("PPSData - clsSQLData", ex)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Applies each CRAM entry for the same route whose from- and to-points both appear in the
    ''' route and whose level range includes StartData.FlightLevel. The level strings lose their
    ''' first character before CInt, so the rest must be numeric or the wrapped exception is thrown.
    ''' </summary>
    Public Sub ApplyCRAM(ByRef CDR As clsCDRData)
        Try
            For Each C As clsCRAMData In FastroutingData.DataLists.CRAMList
                If C.AirRouteDesignator = CDR.Air_Route_Id Then
                    If CDR.Route.IndexOf("/" & C.FromPt & "/") >= 0 And CDR.Route.IndexOf("/" & C.ToPt & "/") >= 0 Then
                        If StartData.FlightLevel >= CInt(C.FlightLevelFrom.Remove(0, 1)) And StartData.FlightLevel <= CInt(C.FlightLevelTo.Remove(0, 1)) Then
                            CDR.ApplyCRAM(C)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Throw New Exception("PPSData - clsSQLData", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Points are matched as "/id/" tokens, and the to-point must come later: route "/A/B/C/" gives
    ''' True for B to C and False for C to B. An empty ToPkt searches for "//", which does not match
    ''' a route written like this.
    ''' </summary>
    Public Function PointsOnCDR(ByVal FromPkt As String, ByVal ToPkt As String, ByVal CDR As clsCDRData) As Boolean
        Dim Found As Boolean = False

        Try
            If CDR.Route.IndexOf("/" & ToPkt & "/") >= 0 And CDR.Route.IndexOf("/" & FromPkt & "/") >= 0 Then ' if both of them are on
                If CDR.Route.IndexOf("/" & ToPkt & "/") > CDR.Route.IndexOf("/" & FromPkt & "/") Then
                    Found = True
                End If
            End If
            Return Found

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try

    End Function

    ''' <summary>
    ''' Collects the CDR items valid at STD whose Air_Route_Id equals the segment's ID; a non-CDR
    ''' segment yields an empty list.
    ''' </summary>
    Private Function CDRClosureGetData(ByVal ADEP As clsAPT, ByVal DEST As clsAPT, ByVal STD As Date, ByVal FromSegment As clsAirWaySegment) As List(Of clsCDRData)
        Dim ReadTime As Date = STD
        Dim CDRList As New List(Of clsCDRData)

        Try
            If FromSegment.CDR Then
                CDRList.AddRange(NAVDataHelperInstance.GetCDRItems(ReadTime).Where(Function(s) s.Air_Route_Id = FromSegment.ID))
            End If

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
        Return CDRList
    End Function

    ''' <summary>
    ''' Draws one line per consecutive pair of points in a run, skipping pairs where either map
    ''' point is (0,0) or the start point's DrawSegment is False. Returns True whenever it does not
    ''' throw.
    ''' </summary>
    Private Function DrawAirWaySegments(ByVal Id As String, ByVal p As List(Of clsAirwaySegmentPoint), ByVal Color As Color, ByVal UpperAwy As Boolean) As Boolean
        Dim ctr As Integer
        Dim CurrentPoint As clsMapPoint
        Dim NextPoint As clsMapPoint
        Dim an0 As Point
        Dim an1 As Point
        Dim idx As Integer
        Dim ConnectingAwy As Boolean = False

        Try

            InsideMapArea(p)

            For ctr = 0 To p.Count - 2
                CurrentPoint = NewMapPoint(p(ctr).Position)
                NextPoint = NewMapPoint(p(ctr + 1).Position)
                If CurrentPoint.x = 0 And CurrentPoint.y = 0 Then
                ElseIf NextPoint.x = 0 And NextPoint.y = 0 Then
                Else
                    ' A hidden segment still advances idx below, so label spacing counts skipped
                    ' pairs.
                    If p(ctr).DrawSegment = False Then
                    Else
                        ' A status stored earlier takes precedence over the point's own CDRClosed
                        ' value.
                        If AwySegmentsCDRStatus.Count > 0 AndAlso AwySegmentsCDRStatus.ContainsKey(p(ctr).RecordId) Then
                            ' Airway was drawn see if airway was valid.
                            p(ctr).CDRClosed = AwySegmentsCDRStatus.Item(p(ctr).RecordId)
                        End If

                        ' The first draw of a segment registers it, so later calls to DrawAirWay
                        ' take the cached path for it.
                        If DrawnAwySegments.ContainsKey(p(ctr).RecordId) = False Then
                            DrawnAwySegments.Add(p(ctr).RecordId, p(ctr).AwyId)
                            If AwySegmentsCDRStatus.ContainsKey(p(ctr).RecordId) = False Then
                                AwySegmentsCDRStatus.Add(p(ctr).RecordId, p(ctr).CDRClosed)
                            End If
                        End If

                        an0 = New Point(CurrentPoint.x, CurrentPoint.y)
                        an1 = New Point(NextPoint.x, NextPoint.y)


                        ' Pen choice in priority order: connecting-airway colour at width 2, CDR
                        ' status 2 in magenta, status 5 in yellow, invalid in red, otherwise the
                        ' given colour.
                        If Color.ToArgb = Colors.ConnectingAwyColor.ToArgb Then
                            ConnectingAwy = True
                            Using awyPen As New Pen(Color, 2)
                                g.DrawLine(awyPen, an0, an1)
                            End Using
                        ElseIf p(ctr).CDRClosed = 2 Then
                            Using awyPen As New Pen(Color.Magenta, 1)
                                g.DrawLine(awyPen, an0, an1)
                            End Using
                        ElseIf p(ctr).CDRClosed = 5 Then
                            Using awyPen As New Pen(Color.Yellow, 1)
                                g.DrawLine(awyPen, an0, an1)
                            End Using
                        Else
                            If p(ctr).Valid = False Then
                                Using awyPen As New Pen(Color.Red, 1)
                                    g.DrawLine(awyPen, an0, an1)
                                End Using
                            Else
                                Using awyPen As New Pen(Color, 1)
                                    g.DrawLine(awyPen, an0, an1)
                                End Using
                            End If
                        End If


                        ' Each drawn segment marks its start point here; the end point of the last
                        ' segment is marked after the loop.
                        If MarkPointsOnAirway = True Then
                            DrawBullsEye(an0)
                        End If

                        If StartData.StartUpMode = FastroutingMode.Viewer Then
                            DrawLabel(an0, p(ctr).PtId, LabelSize, New Point(10, -10))
                        End If


                        If ShowAirwayLabels = 1 OrElse StartData.StartUpMode = FastroutingMode.Viewer Then
                            If Common.ItemSize = MapItemSize.Small Then
                                ' With small items only even idx values get a label, so pairs 0,
                                ' 2, 4 are labelled and 1, 3 are not.
                                If idx = 0 OrElse idx / 2 = Int(idx / 2) Then
                                    DrawAwyLabel(an0, an1, Id, p(ctr).OneWay, ConnectingAwy)
                                End If
                            Else
                                DrawAwyLabel(an0, an1, Id, p(ctr).OneWay, ConnectingAwy)
                            End If


                        End If
                    End If
                End If
                idx = idx + 1
            Next ctr

            ' After the loop an1 holds the end of the last drawn segment, or the default Point if
            ' none was drawn.
            If MarkPointsOnAirway = True Then
                DrawBullsEye(an1)
            End If

            If StartData.StartUpMode = FastroutingMode.Viewer Then
                ' For a non-empty run ctr ends at p.Count - 1, so this labels the run's last
                ' point.
                DrawLabel(an1, p(ctr).PtId, LabelSize, New Point(10, -10))
            End If

            Return True

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function
    ''' <summary>
    ''' Exposes the airway line stack; the setter replaces the whole stack.
    ''' </summary>
    Public Property AirwayLines As Concurrent.ConcurrentStack(Of AirwayLine)
        Get
            Return _AirwayLines
        End Get
        Set(value As Concurrent.ConcurrentStack(Of AirwayLine))
            _AirwayLines = value
        End Set
    End Property

    ''' <summary>
    ''' Records the point, wrapped as "/PtId/", under its cruise table in RouteData. It returns
    ''' early when airports say not to add, or when the table name is empty. It creates the list on
    ''' first use and never adds a duplicate entry.
    ''' </summary>
    Private Sub AddAwySegmentToCruiseTable(CruiseTable As String, PtId As String)
        Try
            If ShouldAirwaySegmentsBeAddedToCruiseTable(StartData.ADEP, StartData.DEST) = False Then Exit Sub
            If CruiseTable = "" Then Exit Sub

            If RouteData.CruiseTableList.ContainsKey(CruiseTable) Then
                Dim lst As List(Of String) = RouteData.CruiseTableList(CruiseTable)
                If lst.Contains("/" & PtId & "/") = False Then
                    lst.Add("/" & PtId & "/")
                End If
            Else
                Dim lst As New List(Of String)
                lst.Add("/" & PtId & "/")
                RouteData.CruiseTableList.Add(CruiseTable, lst)
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub
#End Region

End Class
