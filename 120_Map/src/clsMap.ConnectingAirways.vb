Option Explicit On

Imports System.Linq
Imports SelnoTix
Imports SelnoTix.Domain
Imports SelnoTix.Domain.ASNAV
Imports SelnoTix.Legacy
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.NavigationDatabase
Imports SelnoTix.NavigationDatabase.Entity
Imports SelnoTix.NavigationDatabase.Interfaces
Imports SelnoTix.Utility.ASErrorHandling
Imports GeoLib.ASGeometry
Imports PPSData
Imports PPSData.FastroutingData.MapData
Imports Microsoft.SqlServer.Types
Imports PPSData.FastroutingData

Partial Public Class clsMap
    Implements IDisposable

    ''' <summary>
    ''' Decides by the regions of departure and destination airport whether airway segments should be added to the cruise tables.
    ''' The result of the first call is kept.
    ''' </summary>
    ''' <param name="ADEP">Departure airport.</param>
    ''' <param name="DEST">Destination airport.</param>
    Private Function ShouldAirwaySegmentsBeAddedToCruiseTable(ByVal ADEP As clsAPT, ByVal DEST As clsAPT) As Boolean
        ' The first call's answer is kept for the life of this instance, and nothing shown clears
        ' it. Later calls with other airports get the same result until the field is reset.
        If Not pShouldAirwaySegmentsBeAddedToCruiseTables.HasValue Then
            ' Some region tests read Apt.FIR and others read Apt.Id, so a pair can match on one
            ' field and miss on the other. Keep this in mind when reordering or merging branches.
            If APTInSouthEUR(ADEP) AndAlso APTInSouthEUR(DEST) Then
                pShouldAirwaySegmentsBeAddedToCruiseTables = False
            ElseIf APTInNorthWestEUR(ADEP) AndAlso APTInNorthWestEUR(DEST) Then
                pShouldAirwaySegmentsBeAddedToCruiseTables = False
            ElseIf APTInAFR(ADEP) AndAlso APTInAFR(DEST) Then
                pShouldAirwaySegmentsBeAddedToCruiseTables = False
            ElseIf APTInMES(ADEP) AndAlso APTInMES(DEST) Then
                pShouldAirwaySegmentsBeAddedToCruiseTables = False
            ElseIf APTInCANSAMUSA(ADEP) AndAlso APTInCANSAMUSA(DEST) Then
                pShouldAirwaySegmentsBeAddedToCruiseTables = False
            ElseIf (APTInAFR(ADEP) OrElse APTInSAM(ADEP)) AndAlso (APTInAFR(DEST) OrElse APTInSAM(DEST)) Then
                pShouldAirwaySegmentsBeAddedToCruiseTables = False
            ElseIf (APTInNorthWestEUR(ADEP) OrElse APTInSouthEURExceptTurkey(ADEP)) AndAlso (APTInNorthWestEUR(DEST) OrElse APTInSouthEURExceptTurkey(DEST)) Then
                pShouldAirwaySegmentsBeAddedToCruiseTables = False
            ElseIf (APTInAFR(ADEP) OrElse APTInMES(ADEP)) AndAlso (APTInAFR(DEST) OrElse APTInMES(DEST)) Then
                pShouldAirwaySegmentsBeAddedToCruiseTables = False
            ElseIf (APTInAFR(ADEP) OrElse APTInSouthEastAsiaOrAustralia(ADEP)) AndAlso (APTInAFR(DEST) OrElse APTInSouthEastAsiaOrAustralia(DEST)) Then
                pShouldAirwaySegmentsBeAddedToCruiseTables = False
            ElseIf (APTInSAM(ADEP) OrElse APTInMES(ADEP)) AndAlso (APTInSAM(DEST) OrElse APTInMES(DEST)) Then
                pShouldAirwaySegmentsBeAddedToCruiseTables = False
            ElseIf (APTInSAM(ADEP) OrElse APTInSouthEastAsiaOrAustralia(ADEP)) AndAlso (APTInSAM(DEST) OrElse APTInSouthEastAsiaOrAustralia(DEST)) Then
                pShouldAirwaySegmentsBeAddedToCruiseTables = False
            ElseIf (APTInSouthEURExceptTurkey(ADEP) OrElse APTInNorthEURExceptBaltikum(ADEP)) AndAlso APTInCANSAMUSA(DEST) Then
                pShouldAirwaySegmentsBeAddedToCruiseTables = False
            ElseIf APTInCANSAMUSA(ADEP) AndAlso (APTInSouthEURExceptTurkey(DEST) OrElse APTInNorthEURExceptBaltikum(DEST)) Then
                pShouldAirwaySegmentsBeAddedToCruiseTables = False
            Else
                ' True is reached only when none of the region pairs above matched. For example,
                ' ADEP FIR "LT.." with DEST Id "ED.." passes every test and yields True, because
                ' Turkey is excluded from the south-without-Turkey checks.
                pShouldAirwaySegmentsBeAddedToCruiseTables = True
            End If
        End If

        Return pShouldAirwaySegmentsBeAddedToCruiseTables.Value
    End Function

    ''' <summary>
    ''' Is the airport in South America (including Central America and the Caribbean)?
    ''' </summary>
    Private Shared Function APTInSAM(ByVal Apt As clsAPT) As Boolean
        Try
            ' A Nothing Apt or FIR throws here. Every region helper rethrows as a plain Exception
            ' that carries only the original's text, so callers cannot catch the original
            ' exception type.
            If Apt.FIR.StartsWith("S") OrElse Apt.FIR.StartsWith("M") OrElse Apt.FIR.StartsWith("T") Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Is the airport in Canada, the USA or South America?
    ''' </summary>
    Private Shared Function APTInCANSAMUSA(ByVal Apt As clsAPT) As Boolean
        Try
            If Apt.FIR.StartsWith("K") OrElse Apt.FIR.StartsWith("B") OrElse Apt.FIR.StartsWith("C") OrElse Apt.FIR.StartsWith("S") OrElse Apt.FIR.StartsWith("M") OrElse Apt.FIR.StartsWith("T") Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Is the airport in Southern Europe?
    ''' </summary>
    Private Shared Function APTInSouthEUR(ByVal Apt As clsAPT) As Boolean
        Try
            If Apt.FIR.StartsWith("L") Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Is the airport in Southern Europe, but not in Turkey?
    ''' </summary>
    Private Shared Function APTInSouthEURExceptTurkey(ByVal Apt As clsAPT) As Boolean
        Try
            If Apt.FIR.StartsWith("L") AndAlso Not Apt.FIR.StartsWith("LT") Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Is the airport in Northern Europe, but not in the Baltic states?
    ''' </summary>
    Private Shared Function APTInNorthEURExceptBaltikum(ByVal Apt As clsAPT) As Boolean
        Try
            If Apt.FIR.StartsWith("E") AndAlso Not Apt.FIR.StartsWith("EE") AndAlso Not Apt.FIR.StartsWith("EP") AndAlso Not Apt.FIR.StartsWith("EV") AndAlso Not Apt.FIR.StartsWith("EY") Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Is the airport in North West Europe?
    ''' </summary>
    Private Shared Function APTInNorthWestEUR(ByVal Apt As clsAPT) As Boolean
        Try
            ' This test reads the airport Id, not the FIR.
            If Apt.Id.StartsWith("EK") OrElse Apt.Id.StartsWith("ED") OrElse Apt.Id.StartsWith("EN") OrElse Apt.Id.StartsWith("ES") OrElse Apt.Id.StartsWith("EH") OrElse Apt.Id.StartsWith("EI") OrElse Apt.Id.StartsWith("EG") OrElse Apt.Id.StartsWith("EB") OrElse Apt.Id.StartsWith("EL") Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Is the airport in Africa?
    ''' </summary>
    Private Shared Function APTInAFR(ByVal Apt As clsAPT) As Boolean
        Try
            If Apt.Id.StartsWith("D") OrElse Apt.Id.StartsWith("G") OrElse Apt.Id.StartsWith("H") OrElse Apt.Id.StartsWith("F") Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Is the airport in the Middle East?
    ''' </summary>
    Private Shared Function APTInMES(ByVal Apt As clsAPT) As Boolean
        Try
            If Apt.Id.StartsWith("O") Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Is the airport in South East Asia or Australia?
    ''' </summary>
    Private Shared Function APTInSouthEastAsiaOrAustralia(ByVal Apt As clsAPT) As Boolean
        Try
            If Apt.Id.StartsWith("A") OrElse Apt.Id.StartsWith("N") OrElse Apt.Id.StartsWith("Y") OrElse Apt.Id.StartsWith("W") Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Draw the NON STANDARD Connection between <see cref="clsAirWay"/>. This function is not using database
    ''' </summary>
    Public Sub DrawConnectingAirwaysFromList()
        ' Using Port From Legacy To draw connecting airways
        Dim Msg As MapProcess
        Try
            ' Check for null references
            If (PPSData.FastroutingData.StartData.OrigBLPos IsNot Nothing) AndAlso (PPSData.FastroutingData.Common.CurrentItem IsNot Nothing) Then
                'Messaging
                Msg = New MapProcess
                Msg.Start("Draw Connecting Airways From List")
                RaiseEvent Map_Action(Msg.ToString)
                ' ConnectingAwyList must be set before this call. The guard above does not check
                ' it.
                For Each Entry As clsAirWay In ConnectingAwyList
                    DrawAirWay(Entry, Nothing)
                Next
                Msg.Stop("Finished drawing Connecting Airways From List.")
                RaiseEvent Map_Action(Msg.ToString)
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMAP", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Draw the Connection between <see cref="clsAirWay"/></summary>
    Public Sub DrawConnectingAirwaysFromSQL()
        Try
            Dim currentItemNr As Integer
            Dim connectingAirways As List(Of EAirway)

            Dim start As DateTime = DateTime.Now()

            ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Drawing connecting airways")
            ' With no current item, or an item without a navigation point, nothing is drawn and no
            ' message is raised.
            If PPSData.FastroutingData.Common.CurrentItem Is Nothing OrElse PPSData.FastroutingData.Common.CurrentItem.Item Is Nothing Then
                Exit Sub
            End If

            currentItemNr = PPSData.FastroutingData.Common.CurrentItem.Number

            ' Only airways whose FromPointId or ToPointId equals the current item's number are
            ' selected. Segment direction is sorted out per segment in
            ' DrawConnectingAirwayFromSQL.
            connectingAirways = (From airway In NavRepo.Airways Where airway.FromPointId = currentItemNr Or airway.ToPointId = currentItemNr).ToList()

            For Each airway As EAirway In connectingAirways
                DrawConnectingAirwayFromSQL(airway, PPSData.FastroutingData.Common.CurrentItem)
            Next

            ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Finished drawing " & connectingAirways.Count & " connecting airways")

            ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Drawing connecting airways from SQL finished: " & (DateTime.Now() - start).TotalMilliseconds.ToString())
        Catch ex As Exception
            Throw New Exception("Map - clsMAP", ex)
        End Try
    End Sub


    ''' <summary>
    ''' For connecting airways the route has to be loaded from <see cref="FastroutingData.StartData.OrigBLPos"/> to <see cref="FastroutingData.StartData.DestBLPos"/>. Every airway with all its segments is drawn.
    ''' All segments are drawn, because different segments can differ in max flight level and direction. The From-through-To direction is used, see method <see cref="IsAirwayOpen"/>.
    ''' </summary>
    ''' <param name="airway">Connecting airway</param>
    ''' <param name="currentItem">Current item, that should be a MT or RS type. Only connecting airways with start or end in the current item are drawn.</param>
    ''' <remarks>
    ''' This routine replaces the slow old approach where routes were loaded from <see cref="FastroutingData.StartData.OrigBLPos"/> to <see cref="FastroutingData.StartData.DestBLPos"/>
    ''' and all navigation points which were connected via airways were checked to find connecting airways.
    ''' </remarks>
    Public Sub DrawConnectingAirwayFromSQL(ByVal airway As EAirway, ByVal currentItem As clsMapItem)
        Try
            Dim start As DateTime = DateTime.Now()

            If airway Is Nothing Then
                Exit Sub
            End If

            ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Drawing connecting airway")

            If currentItem Is Nothing OrElse currentItem.Item Is Nothing Then
                Exit Sub
            End If

            Dim currentItemNr As Integer
            Dim isUpperAirway As Boolean
            Dim startSegments As List(Of EAirwaySegment)

            currentItemNr = currentItem.Number
            isUpperAirway = True

            startSegments = New List(Of EAirwaySegment)

            For Each segment As EAirwaySegment In airway.Segments
                Dim maxFlightLevel As Integer
                TryGetFlightlevelAsInteger(segment.MaxFlightLevel, maxFlightLevel)

                ' A single segment with a max level below FL245 marks the whole airway as lower.
                ' For example, segments at 460 and 240 give isUpperAirway = False.
                If maxFlightLevel < 245 Then
                    isUpperAirway = False
                End If

                ' A segment that starts at the current point is checked in its stored direction.
                If segment.From.PointId = currentItemNr AndAlso IsAirwayOpen(airway.Identifier, FastroutingData.StartData.STDDate, segment.From, segment.To, FastroutingData.StartData.FlightLevel, FastroutingData.StartData.LoadTacanRoutes) Then
                    startSegments.Add(segment)
                End If

                ' A segment that ends at the current point is reversed, so that drawing runs away
                ' from the current point.
                If segment.To.PointId = currentItemNr Then
                    Dim reverseSegment As EAirwaySegment = NavigationDataHelper.ConvertToReverseAirwaySegment(segment)

                    If IsAirwayOpen(airway.Identifier, FastroutingData.StartData.STDDate, reverseSegment.From, reverseSegment.To, FastroutingData.StartData.FlightLevel, FastroutingData.StartData.LoadTacanRoutes) Then
                        startSegments.Add(reverseSegment)
                    End If
                End If
            Next

            ' If no open segment touches the current point, nothing is drawn for this airway.
            If startSegments.Any() Then
                DrawConnectingAirwayFromStartSegments(startSegments, airway, isUpperAirway)
            End If

            ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Drawing connecting airway from SQL finished: " & (DateTime.Now() - start).TotalMilliseconds.ToString())
        Catch ex As Exception
            Throw New Exception("Map - clsMAP", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Besides PPSData <see cref="FastroutingData.StartData.FlightLevel"/> the end of this airway troughout the map is also considered.
    ''' </summary>
    ''' <param name="startSegments">Segments where to start drawing.</param>
    ''' <param name="airway">The airway to draw.</param>
    ''' <param name="isUpperAirway">Is this link piece a part of an upper airway.</param>
    ''' <remarks>When airways are not open for the given FL still the airway end through the map could be close and should be colored with solid line. This route ends before.</remarks>
    Private Sub DrawConnectingAirwayFromStartSegments(ByVal startSegments As IEnumerable(Of EAirwaySegment), ByVal airway As EAirway, ByVal isUpperAirway As Boolean)
        If startSegments Is Nothing OrElse Not startSegments.Any() OrElse airway Is Nothing Then
            Exit Sub
        End If

        For Each startSegment As EAirwaySegment In startSegments
            DrawConnectingAirwayFromStartSegment(startSegment, airway, isUpperAirway)
        Next
    End Sub

    ''' <summary>
    ''' Draw connecting airway from start segment from map item.
    ''' </summary>
    ''' <param name="startSegment">Start segment.</param>
    ''' <param name="airway">The whole airway.</param>
    ''' <param name="isUpperAirway">Is upper airway?</param>
    Private Sub DrawConnectingAirwayFromStartSegment(ByVal startSegment As EAirwaySegment, ByVal airway As EAirway, ByVal isUpperAirway As Boolean)
        Dim airwaySegmentPoints As New List(Of clsAirwaySegmentPoint)

        Dim airwayToDraw As EAirway = airway

        ' A start segment taken from a reversed segment may only be found in the reversed airway.
        ' TryReverseAirway returns Nothing on failure, and the check then fails, so the airway is
        ' skipped.
        If Not DoesAirwayContainSegment(airwayToDraw, startSegment) Then
            airwayToDraw = TryReverseAirway(airway)
            If Not DoesAirwayContainSegment(airwayToDraw, startSegment) Then
                'Something is really, really wrong. The airway has to have the start segment! If we ever hit this place, then there is a bug in the code or the data is corrupted.
                Exit Sub
            End If
        End If

        Dim drawing As Boolean = False

        Dim fromPointId As Integer = startSegment.From.PointId
        Dim toPointId As Integer = startSegment.To.PointId

        For Each segment As EAirwaySegment In airwayToDraw.Segments
            ' Drawing starts only at a segment whose From and To ids both equal the start
            ' segment's ids.
            If segment.From.PointId = fromPointId AndAlso segment.To.PointId = toPointId Then
                drawing = True
            End If

            ' Once started, drawing never stops being true. It only ends at the first closed
            ' segment, so the drawn run is contiguous from the start segment.
            If drawing Then
                Dim maxFlightLevel As Integer
                TryGetFlightlevelAsInteger(segment.MaxFlightLevel, maxFlightLevel)

                ' isUpperAirway is passed ByVal, so lowering it here affects only the drawing for
                ' this start segment.
                If maxFlightLevel < 245 Then
                    isUpperAirway = False
                End If

                If Not IsAirwayOpen(airway.Identifier, FastroutingData.StartData.STDDate, segment.From, segment.To, FastroutingData.StartData.FlightLevel, FastroutingData.StartData.LoadTacanRoutes) Then
                    Exit For
                End If

                'Airway is open for the current time, FL and tacan settings. We only have one segment in one general direction, no cut offs.
                Dim pointHasBoeingAircraftCode As Integer = 0
                Dim pointHasSoloBoeingAircraftCode As Boolean = True
                Dim pointIsReporting As Boolean = False
                Dim pointIsHolding As Boolean = True
                Dim airwayFromPointId As Integer = 0

                ' The start point is added once, from the first drawn segment. Each segment then
                ' adds its To point, so n segments give n + 1 points.
                If Not airwaySegmentPoints.Any() Then
                    'Add start point.
                    airwaySegmentPoints.Add(New clsAirwaySegmentPoint(segment.From.Identifier, New clsPosition(segment.From.Position.Latitude, segment.From.Position.Longitude), pointHasBoeingAircraftCode, pointHasSoloBoeingAircraftCode, GetAirwaySegmentOneway(segment), pointIsReporting, pointIsHolding, airwayFromPointId, segment.Airway.Identifier))
                End If

                'Add to point.
                airwaySegmentPoints.Add(New clsAirwaySegmentPoint(segment.To.Identifier, New clsPosition(segment.To.Position.Latitude, segment.To.Position.Longitude), pointHasBoeingAircraftCode, pointHasSoloBoeingAircraftCode, GetAirwaySegmentOneway(segment), pointIsReporting, pointIsHolding, airwayFromPointId, segment.Airway.Identifier))
            End If
        Next

        ' This is also called when the first segment was closed and the point list is empty.
        DrawAirWaySegments(airway.Identifier, airwaySegmentPoints, Colors.ConnectingAwyColor, isUpperAirway)
    End Sub

    ''' <summary>
    ''' Try to reverse airway.
    ''' </summary>
    ''' <param name="airway">Airway.</param>
    ''' <returns>Reversed airway.</returns>
    ''' <remarks>Reverse airway method throws exception which should not break the drawing algorithm, but ignore this airway.</remarks>
    Private Function TryReverseAirway(ByRef airway As EAirway) As EAirway
        If airway Is Nothing Then
            Return Nothing
        End If

        Dim reversedAirway As EAirway = Nothing

        ' Errors from reversing are logged at debug level and turned into a Nothing result, so one
        ' airway that cannot be reversed does not stop the other airways from drawing.
        Try
            reversedAirway = GetReverseAirway(airway)
        Catch ex As Exception
            s_Log.DebugFormat("Error trying to reverse the airway: {0}{1}{2}", airway.Identifier, Environment.NewLine, ex.ToString())
        End Try

        Return reversedAirway
    End Function


    Public Function GetReverseAirway(ByVal airway As EAirway) As EAirway
        Return NAVDataHelperInstance.GetReverseAirway(airway)
    End Function

    Private Function DoesAirwayContainSegment(ByVal airway As EAirway, ByVal segment As EAirwaySegment) As Boolean
        ' A Nothing or empty airway counts as not containing the segment. This is what makes a
        ' failed reverse skip the airway.
        If airway Is Nothing OrElse segment Is Nothing OrElse airway.Segments Is Nothing OrElse Not airway.Segments.Any() Then
            Return False
        End If

        Return airway.Segments.Any(Function(s) s.From.PointId = segment.From.PointId AndAlso s.To.PointId = segment.To.PointId)
    End Function


    Public Function GetAwysFromNavItem(ByVal Item As clsMapItem) As String
        Dim NrID As Integer
        Try
            ' Item types not listed leave NrID at 0, and the method then returns an empty string.
            ' A Nothing Item throws and is wrapped.
            Select Case Item.Type
                Case MapItemType.AWYFix, MapItemType.Waypoint
                    NrID = CType(Item.Item, clsAWYFix).Number
                Case MapItemType.TACAN
                    NrID = CType(Item.Item, clsTACAN).Number
                Case MapItemType.VOR
                    NrID = CType(Item.Item, clsVOR).Number
                Case MapItemType.NDB
                    NrID = CType(Item.Item, clsNDB).Number
                Case MapItemType.RVSM
                    NrID = CType(Item.Item, clsRVSM).Number
            End Select

            If NrID = 0 Then
                Return String.Empty
            End If

            Return NAVDataHelperInstance.GetAirwaysFromPointId(NrID)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' This method resets the buffer of getting same airway
    ''' It should be called if:
    '''  - new route loaded
    '''  - preffered awy setting changed
    ''' </summary>
    Public Sub ResetSameAwyBuffer()
        Try
            ' Throws, wrapped, if the buffer was never created. Callers must also reset it when
            ' the STD date or the TACAN setting changes.
            _SameAwyBuffer.Clear()
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    Public Function OnSameAwy(ByVal PrevItem As clsMapItem, ByVal Item As clsMapItem, ByVal PreferredAWY As String) As String
        Dim sResult As String
        Try
            sResult = OnSameAwy(PrevItem, Item, PreferredAWY, False)
            Return sResult
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    Public Function OnSameAwy(ByVal PrevItem As clsMapItem, ByVal Item As clsMapItem, ByVal PreferredAWY As String, ByVal BypassChk As Boolean) As String
        Try
            Dim PrevItemAwys As String = ""
            Dim ItemAwys As String = ""
            Dim CommonAwys As New List(Of String)
            Dim SameAwy As String = ""
            Dim Awy As String = ""
            Dim currentKey As String = ""

            If PrevItem IsNot Nothing AndAlso Item IsNot Nothing Then
                ' The key covers the two Ids, the flight level, the preferred airway and
                ' BypassChk, for example "ABC-XYZ-350-UL610-False". STDDate and LoadTacanRoutes
                ' are not part of the key, so the buffer must be reset when either changes.
                currentKey = PrevItem.Id & "-" & Item.Id & "-" & CStr(FastroutingData.StartData.FlightLevel) & "-" & PreferredAWY & "-" & BypassChk.ToString
            End If

            If _SameAwyBuffer.Contains(currentKey) Then
                SameAwy = CStr(_SameAwyBuffer(currentKey))
                Return SameAwy
            End If

            Dim SplitedPrevItemAwys() As String = Nothing
            Dim SplitedItemAwys() As String = Nothing

            If PrevItem IsNot Nothing Then
                PrevItemAwys = GetAwysFromNavItem(PrevItem)
                If PrevItemAwys IsNot Nothing AndAlso PrevItemAwys <> "" Then
                    SplitedPrevItemAwys = PrevItemAwys.Split("/".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                End If
            End If

            If Item IsNot Nothing Then
                ItemAwys = GetAwysFromNavItem(Item)
                If ItemAwys IsNot Nothing AndAlso ItemAwys <> "" Then
                    SplitedItemAwys = ItemAwys.Split("/".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                End If
            End If

            ' If either item is missing or has no airways, the method returns here before anything
            ' is stored, so the empty key is never cached.
            If SplitedPrevItemAwys Is Nothing OrElse SplitedItemAwys Is Nothing Then
                Return SameAwy
            End If

            ' The swap makes the loop below run over the shorter list. It also decides which
            ' list's order picks the result when the preferred airway is not common.
            If SplitedPrevItemAwys.Length > SplitedItemAwys.Length Then
                Dim TmpArray() As String = CType(SplitedItemAwys.Clone, String())
                SplitedItemAwys = CType(SplitedPrevItemAwys.Clone, String())
                SplitedPrevItemAwys = CType(TmpArray.Clone, String())
            End If

            For Each Awy In SplitedPrevItemAwys.Reverse()
                Awy = Awy.Trim()

                ' When TACAN routes are not loaded, TACAN airways are never returned, even if both
                ' points share one.
                If Not PPSData.FastroutingData.StartData.LoadTacanRoutes AndAlso NAVDataHelperInstance.IsTacanRoute(Awy) AndAlso Not PPSData.FastroutingData.StartData.LoadTacanRoutes Then
                    'Check on Tacan routes we do not going to load.
                    Continue For
                End If

                ' Only the iterated side is trimmed. Entries of the other list are compared as
                ' they stand, and the comparison is case-sensitive.
                If Array.IndexOf(SplitedItemAwys, Awy) >= 0 Then
                    ' BypassChk returns common airways without checking opening time, flight level
                    ' or TACAN setting.
                    If BypassChk Then
                        If Not CommonAwys.Contains(Awy) Then CommonAwys.Add(Awy)
                    Else
                        If IsAirwayOpen(Awy, FastroutingData.StartData.STDDate, PrevItem, Item, FastroutingData.StartData.FlightLevel, FastroutingData.StartData.LoadTacanRoutes) Then
                            If Not CommonAwys.Contains(Awy) Then CommonAwys.Add(Awy)
                        End If
                    End If
                End If
            Next

            For Each Awy In CommonAwys
                SameAwy = Awy

                ' The preferred airway wins only if it is common and open. Otherwise the result
                ' falls back to the ordering rule above.
                If Awy = PreferredAWY Then
                    Exit For
                End If
            Next

            ' An empty result is also cached, so a pair with no common open airway is not queried
            ' again until the buffer is reset.
            If Not _SameAwyBuffer.Contains(currentKey) Then
                _SameAwyBuffer.Add(currentKey, SameAwy)
            End If

            Return SameAwy
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    Private Function IsAirwayOpen(ByVal airwayId As String, ByVal std As DateTime, ByVal fromItem As clsMapItem, ByVal toItem As clsMapItem, ByVal flightLevel As Integer, ByVal loadTacanRoutes As Boolean) As Boolean
        ' Missing items, or items that are not clsNAVItem, count as closed, so no airway is
        ' returned for them.
        If fromItem Is Nothing OrElse toItem Is Nothing OrElse fromItem.Item Is Nothing OrElse toItem.Item Is Nothing Then
            Return False
        End If

        Dim fromNavItem As clsNAVItem = TryCast(fromItem.Item, clsNAVItem)
        Dim toNavItem As clsNAVItem = TryCast(toItem.Item, clsNAVItem)
        If fromNavItem Is Nothing OrElse toNavItem Is Nothing Then
            Return False
        End If

        Return IsAirwayOpen(airwayId, std, fromNavItem, toNavItem, flightLevel, loadTacanRoutes)
    End Function

    Private Function IsAirwayOpen(ByVal airwayId As String, ByVal std As DateTime, ByVal fromItem As clsNAVItem, ByVal toItem As clsNAVItem, ByVal flightLevel As Integer, ByVal loadTacanRoutes As Boolean) As Boolean
        Dim fromPoint As IPoint = GetPoint(fromItem)
        Dim toPoint As IPoint = GetPoint(toItem)

        Return IsAirwayOpen(airwayId, std, fromPoint, toPoint, flightLevel, loadTacanRoutes)
    End Function
End Class
