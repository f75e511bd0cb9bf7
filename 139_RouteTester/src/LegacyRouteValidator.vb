' Turns an ATC route string into rows of a route DataSet, each naming a point, the airway or DCT
' leading to it, the cruise and ATC flight levels in force there, and a marker that a /K group
' sets to Z. Every lookup goes through NavigationDataHelper built on the navigation data set given
' to a constructor, while user waypoints and user airports, loaded once per instance, are searched
' first. The longer constructor runs a validating Initialize that returns error text for bad
' departure, destination, route, level or departure point. GetRouteFromATCRoute rebuilds the
' shared route DataSet on each call. SID and STAR data found along the way are cached in two
' dictionaries that GetSIDFromId and GetSTARFromId read before asking the navigation data.
Imports SelnoTix.Domain.ASInterfaces.EntityInterfaces
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Domain.ASNAV
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems

Public Class LegacyRouteValidator
    ''' <summary>
    ''' Navigation data handed to NavigationDataHelper.Instance for every airport, airway, SID, STAR
    ''' and point lookup.
    ''' </summary>
    Private _navDataSet As INAVDataSet
    ''' <summary>
    ''' Output of GetRouteFromATCRoute; the same DataSet is cleared and refilled on each call, so a
    ''' reference returned earlier changes on the next call.
    ''' </summary>
    Private _routeDataSet As DataSet
    ''' <summary>
    ''' User airports, searched by exact Id before the navigation data in LoadSingleAPTFromSQL;
    ''' replaced only by a non-empty load.
    ''' </summary>
    Private _userAptList As New List(Of clsMapItem)
    ''' <summary>
    ''' User waypoints, loaded once in Initialize and searched by position or by Id in the two
    ''' GetUDWP overloads.
    ''' </summary>
    Private _udwpList As New List(Of clsMapItem)
    Private _departureAirportIcaoCode As String
    Private _destinationAirportIcaoCode As String
    Private _atcRoute As String
    ''' <summary>
    ''' Whole flight level after parsing in Initialize; non-zero once Initialize returns no error.
    ''' </summary>
    Private _flightLevel As Integer
    Private _departureAirport As clsAPT
    ''' <summary>
    ''' Distance threshold for matching waypoints by position: compared with GCDistanceTo results
    ''' and passed as the range to FindClosestNavWithinRangeFromNAV2.
    ''' </summary>
    Private _navPrecision As Integer = 2
    ''' <summary>
    ''' Departure point resolved by Initialize, first from user waypoints, then from the nearest
    ''' navigation item.
    ''' </summary>
    Private _depPoint As clsMapItem
    Private _star As clsStarData
    Private _sid As clsSidData
    ''' <summary>
    ''' SID cache keyed by the SID's last point ID, filled when a route starts with a SID.
    ''' </summary>
    Private ReadOnly _departurePoints As New Dictionary(Of String, clsSidData)
    ''' <summary>
    ''' STAR cache keyed by the point written for the arrival, which is either the STAR's first
    ''' point or an earlier route point that lies on the STAR.
    ''' </summary>
    Private ReadOnly _arrivalPoints As New Dictionary(Of String, clsStarData)

    ''' <summary>
    ''' Sets only the navigation data and an empty route DataSet; the user waypoint and airport
    ''' lists stay empty, so GetUDWP finds nothing on this path.
    ''' </summary>
    Public Sub New(navDataSet As INAVDataSet)
        Initialize(navDataSet)
    End Sub

    Public Sub New(user As ASInterfaces.UserInterfaces.IUser, routeItem As PPSData.ClsRouteListItem, navDataSet As INAVDataSet)
        ' Must run first because it assigns _navDataSet, which the lookups in the second
        ' Initialize use.
        Initialize(navDataSet)
        Initialize(user, routeItem.Adep, routeItem.Dest, routeItem.Route, routeItem.Flightlevel, routeItem.DepPoint)
    End Sub

    Private Sub Initialize(navDataSet As INAVDataSet)
        Try
            _navDataSet = navDataSet
            _routeDataSet = PPSData.FastroutingData.RouteData.CreateRouteDataSet()
        Catch ex As Exception
            ' Rethrows with the full text of the original exception as the message.
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns String.Empty on success or the first "Error! ..." message met; checks run in the
    ''' order shown, so later problems go unreported. The flightLevel string must not be Nothing,
    ''' since StartsWith is called on it.
    ''' </summary>
    Private Function Initialize(user As ASInterfaces.UserInterfaces.IUser, departureIcaoCode As String, destinationIcaoCode As String, routeString As String, flightLevel As String, departurePoint As clsMapItem) As String
        Try
            _navDataSet = _navDataSet

            _routeDataSet = PPSData.FastroutingData.RouteData.CreateRouteDataSet()

            ' Loaded only while empty, so a second call on the same instance keeps the earlier
            ' list.
            If _udwpList.Count = 0 Then
                Try
                    If _udwpList.Count = 0 Then
                        _udwpList = PPSData.FastroutingData.FileData.LoadUDWP(user)
                    End If
                Catch ex As Exception
                    Throw New Exception("UDWPDataLoader - DoLoadUDWP", ex)
                End Try
            End If

            If _userAptList.Count = 0 Then
                Try
                    If _userAptList.Count = 0 Then
                        Dim udList = New PPSData.clsUserAptFile(user).Load
                        ' A Nothing or empty load leaves the existing list in place.
                        If udList IsNot Nothing AndAlso udList.Count > 0 Then
                            'add the real list
                            _userAptList = udList
                        End If
                    End If
                Catch ex As Exception
                    Throw New Exception("PPSData - clsSQLData", ex)
                End Try
            End If

            ' An empty code leaves any earlier value untouched; the destination is then checked on
            ' the next test, which catches both unset and empty.
            If departureIcaoCode <> "" Then
                _departureAirportIcaoCode = departureIcaoCode.ToUpper
            End If

            If destinationIcaoCode <> "" Then
                _destinationAirportIcaoCode = destinationIcaoCode.ToUpper
            End If

            If _destinationAirportIcaoCode = "" Then
                Return "Error! DEST is missing"
            End If

            _atcRoute = routeString
            If _atcRoute = "" Then
                Return "Error! Route is missing"
            End If

            ' "F350" becomes "350"; an "S" prefix marks a metric level converted below.
            If flightLevel.StartsWith("F") Then
                flightLevel = flightLevel.Remove(0, 1)
            Else
                If flightLevel.StartsWith("S") Then
                    flightLevel = flightLevel.Remove(0, 1)

                    If IsNumeric(flightLevel) Then
                        Try
                            ' Example: "S1100" gives 1100 / 0.3048 = 3608.9, / 100 = 36.09,
                            ' rounded to 36, times 10 = 360.
                            flightLevel = CStr(CInt(Math.Round(CInt(flightLevel) / 0.3048 / 100, 0) * 10))
                        Catch ex As Exception
                            Throw New Exception(ex.ToString)
                        End Try

                    Else
                        Return "Error! Flight level is not numeric"
                    End If
                ElseIf flightLevel = "VFR" Then
                    ' VFR maps to level 55.
                    flightLevel = "55"
                End If
            End If

            ' Catches any other prefix, e.g. "A045" stays non-numeric and is rejected.
            If Not IsNumeric(flightLevel) Then
                Return "Error! Flight level is not numeric"
            End If

            _flightLevel = CInt(flightLevel)


            If _flightLevel = 0 Then
                Return "Error! Flight level can't be 0"
            End If

            'load airport from DB
            If _departureAirportIcaoCode <> "" Then
                ' Looked up in the user airports first, then in the navigation data.
                Dim tempAirport = LoadSingleAPTFromSQL(_departureAirportIcaoCode)
                If tempAirport Is Nothing Then Return "Error! Airport: " & _departureAirportIcaoCode & " not found"
                _departureAirport = tempAirport
            End If

            ' _depPoint is assigned only further down, so on a first call this test rests on the
            ' airport or on GetFirstRoutePoint, which reads the _atcRoute set above.
            If _departureAirport Is Nothing AndAlso _depPoint Is Nothing AndAlso GetFirstRoutePoint() Is Nothing Then
                Return "Error! departure airport is missing and first point on ATC Route not found"
            End If

            If _destinationAirportIcaoCode <> "" Then
                ' The destination is only checked for existence; it is not stored.
                Dim tempArrivalAirport As clsAPT = LoadSingleAPTFromSQL(_destinationAirportIcaoCode)
                If tempArrivalAirport Is Nothing Then Return "Error! Airport: " & _destinationAirportIcaoCode & " not found"
            End If

            If Not departurePoint Is Nothing Then
                ' Prefers a user waypoint with the same Id, or its "*" form, closest to the given
                ' position; otherwise the nearest navigation item with that Id.
                _depPoint = GetUDWP(departurePoint.Id, departurePoint.Position)
                If _depPoint Is Nothing Then
                    _depPoint = NavigationDataHelper.Instance(_navDataSet).FindClosestNavMapItem(departurePoint.Id, departurePoint.Position, True)
                    If _depPoint Is Nothing Then Return "Error! Departure point is missing"
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns the user airport with exactly this Id, else the navigation data's FindApt result,
    ''' else Nothing.
    ''' </summary>
    Private Function LoadSingleAPTFromSQL(text As String) As clsAPT
        Dim item = _userAptList.FirstOrDefault(Function(i) i.Id = text)
        Dim tt As clsAPT
        If item IsNot Nothing Then
            tt = DirectCast(item.Item, clsAPT)
        End If

        If tt Is Nothing Then
            tt = NavigationDataHelper.Instance(_navDataSet).FindApt(text)
        End If

        Return tt
    End Function

    ''' <summary>
    ''' Resolves the route's first point to a map item: skips a leading DCT, matches coordinate
    ''' tokens by distance, and uses the following token as an airway to choose among same-named
    ''' points. Returns Nothing when nothing matches.
    ''' </summary>
    Private Function GetFirstRoutePoint() As clsMapItem
        Try
            Dim firstPoint As String
            Dim nextPoint As String
            Dim tempItem As clsMapItem = Nothing
            ' Splits on single spaces, so doubled or leading spaces produce empty tokens.
            Dim firstNavDataArray = _atcRoute.Split(New Char() {" "c})

            firstPoint = ""
            nextPoint = ""

            firstPoint = firstNavDataArray(0)
            If firstNavDataArray.Length > 1 Then nextPoint = firstNavDataArray(1)


            ' Example: "DCT P1 UL1 P2" gives firstPoint "P1" and nextPoint "UL1".
            If firstPoint = "DCT" Then
                If firstNavDataArray.Length > 1 Then
                    firstPoint = firstNavDataArray(1)
                    If firstNavDataArray.Length > 2 Then nextPoint = firstNavDataArray(2)
                End If
            End If

            If clsPosition.IsPosition(firstPoint) Then
                Dim firstPosition As clsPosition = clsPosition.GetPositionFromString(firstPoint)
                ' A user waypoint within _navPrecision wins over the navigation data.
                tempItem = GetUDWP(firstPosition)

                If tempItem Is Nothing Then
                    tempItem = NavigationDataHelper.Instance(_navDataSet).FindClosestNavWithinRangeFromNAV2(firstPosition, _navPrecision)
                End If
            Else
                firstPoint = firstPoint
                If nextPoint = "" Then
                    tempItem = NavigationDataHelper.Instance(_navDataSet).FindFirstNavMapItemFromNAV2(firstPoint)
                ElseIf nextPoint = "DCT" Then
                    tempItem = NavigationDataHelper.Instance(_navDataSet).FindFirstNavMapItemFromNAV2(firstPoint)
                Else
                    nextPoint = nextPoint
                    ' When the next token is an airway, the point is looked up on that airway,
                    ' which picks the right one among points sharing a name.
                    If NavigationDataHelper.Instance(_navDataSet).IsAirway(nextPoint) Then
                        tempItem = NavigationDataHelper.Instance(_navDataSet).FindNavMapItemOnAirwayFromNAV2(firstPoint, nextPoint)
                    Else
                        tempItem = NavigationDataHelper.Instance(_navDataSet).FindFirstNavMapItemFromNAV2(firstPoint)
                    End If
                End If
            End If
            Return tempItem

        Catch ex As Exception
            Throw New Exception("clsSQLData - GetFirstRoutePoint", ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns the user waypoint nearest RefPos among those strictly closer than _navPrecision, or
    ''' Nothing if none is. Example: waypoints at 0.5 and 1.2 give the 0.5 one; one at exactly 2 is
    ''' excluded. On equal distances the earlier list entry is kept because the comparison is
    ''' strict.
    ''' </summary>
    Public Function GetUDWP(ByVal RefPos As clsPosition) As clsMapItem
        Try

            Dim rangeUDWP As New List(Of clsMapItem)

            For Each item As clsMapItem In _udwpList
                If item.Position.GCDistanceTo(RefPos) < _navPrecision Then
                    rangeUDWP.Add(item)
                End If
            Next

            Dim selectUDWP As clsMapItem = Nothing

            If rangeUDWP.Count = 1 Then
                selectUDWP = rangeUDWP(0)
            ElseIf rangeUDWP.Count > 1 Then
                Dim closestDistance As Double = -1
                For Each udwp As clsMapItem In rangeUDWP
                    ' The -1 sentinel lets the first candidate set the initial closest distance.
                    If closestDistance = -1 OrElse udwp.Position.GCDistanceTo(RefPos) < closestDistance Then
                        closestDistance = udwp.Position.GCDistanceTo(RefPos)
                        selectUDWP = udwp
                    End If
                Next
            End If

            Return selectUDWP
        Catch ex As Exception
            Throw New Exception("PPSData - clsSQLData", ex)
        End Try
    End Function

    ''' <summary>
    ''' Matches user waypoints by Id, also when the given Id carries a leading asterisk (Id "*W1"
    ''' matches a stored "W1"), and when several match returns the one nearest RefPos; Nothing when
    ''' none match.
    ''' </summary>
    Private Function GetUDWP(Id As String, ByVal RefPos As clsPosition) As clsMapItem
        Try

            Dim rangeUDWP As New List(Of clsMapItem)

            For Each item As clsMapItem In _udwpList
                If item.Id = Id OrElse "*" & item.Id = Id Then
                    rangeUDWP.Add(item)
                End If
            Next

            Dim selectUDWP As clsMapItem = Nothing

            If rangeUDWP.Count = 1 Then
                selectUDWP = rangeUDWP(0)
            ElseIf rangeUDWP.Count > 1 Then
                Dim closestDistance As Double = -1
                For Each udwp As clsMapItem In rangeUDWP
                    If closestDistance = -1 OrElse udwp.Position.GCDistanceTo(RefPos) < closestDistance Then
                        closestDistance = udwp.Position.GCDistanceTo(RefPos)
                        selectUDWP = udwp
                    End If
                Next
            End If

            Return selectUDWP
        Catch ex As Exception
            Throw New Exception("PPSData - clsSQLData", ex)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds _routeDataSet from the route tokens in order and returns it. inputDepartureAirport
    ''' is read while the first token is handled, inputDestinationAirport only for the last token.
    ''' Speed/level groups change the levels used for later rows, and an airway token only labels
    ''' the point after it.
    ''' </summary>
    Public Function GetRouteFromATCRoute(inputDepartureAirport As clsAPT,
                                         inputDestinationAirport As clsAPT,
                                         inputAtcRoute As String,
                                         inputFlightLevel As Integer,
                                         inputAtcFlightLevel As Integer) As DataSet
        Dim arrivalToAdd As String = ""
        ' Label for the next point written; reset to DCT after every written point.
        Dim legAirwayLabel As String = "DCT"
        Dim legLastPointOnRoute As String = ""
        ' Last point written by the post-token block, used to join a closing STAR.
        Dim arrivalLastPointOnRoute As String = ""
        Dim isFirstPoint As Boolean = True
        ' Becomes Z after a /K group and is cleared by /N, /M or /F groups; passed with every row.
        Dim holdShortOnPoint As String = ""

        Try
            If _routeDataSet Is Nothing Then _routeDataSet = PPSData.FastroutingData.RouteData.CreateRouteDataSet()
            ' Clearing here means each call starts with no rows, whatever an earlier call left.
            _routeDataSet.Clear()

            Dim navDataArray = inputAtcRoute.Split(New Char() {" "c})
            For i As Integer = 0 To navDataArray.Length - 1
                Dim navDataItem As String = navDataArray(i).ToUpper

                ' Runs once per token: after a speed/level suffix is stripped, Continue Do
                ' re-enters with the bare point name, which is then handled like a plain token;
                ' the Exit Do at the bottom ends the pass.
                Do
                    If isFirstPoint Then 'on first route 
                        'If the point is intersection of departure or arrival
                        If NavigationDataHelper.Instance(_navDataSet).IsSid(navDataItem, inputDepartureAirport.Id) Then
                            _sid = GetSIDFromId(inputDepartureAirport.Id, navDataItem)
                            If Not _departurePoints.ContainsKey(_sid.LastPoint.ID) Then _departurePoints.Add(_sid.LastPoint.ID, _sid)

                            legLastPointOnRoute = _sid.LastPoint.ID
                            PPSData.FastroutingData.RouteData.AddToRouteDS(_routeDataSet, legAirwayLabel, legLastPointOnRoute, inputFlightLevel.ToString, inputAtcFlightLevel.ToString, 0, holdShortOnPoint)
                            legLastPointOnRoute = ""
                        ElseIf navDataItem.IndexOf("/N", System.StringComparison.Ordinal) >= 0 Then
                            If navDataItem.IndexOf("F", navDataItem.IndexOf("/N", StringComparison.Ordinal), StringComparison.Ordinal) >= 0 Then
                                If navDataItem.IndexOf("VFR", navDataItem.IndexOf("/N", StringComparison.Ordinal), StringComparison.Ordinal) < 0 Then
                                    inputFlightLevel = CInt(navDataItem.Substring(navDataItem.IndexOf("/N", StringComparison.Ordinal)).Substring(navDataItem.IndexOf("F", navDataItem.IndexOf("/N", StringComparison.Ordinal), StringComparison.Ordinal) - navDataItem.IndexOf("/N", StringComparison.Ordinal) + 1).ToUpper().Replace("L", ""))
                                    inputAtcFlightLevel = inputFlightLevel
                                End If
                                ' Leaves only the point name, which the next pass of the Do loop
                                ' treats as a plain point.
                                navDataItem = navDataItem.Substring(0, navDataItem.IndexOf("/N", StringComparison.Ordinal))
                                holdShortOnPoint = ""
                                Continue Do
                            End If
                        ElseIf navDataItem.IndexOf("/M", System.StringComparison.Ordinal) >= 0 Then
                            ' Same layout as /N: "P1/M082F350" yields 350.
                            If navDataItem.IndexOf("F", navDataItem.IndexOf("/M", StringComparison.Ordinal), StringComparison.Ordinal) >= 0 Then
                                If navDataItem.IndexOf("VFR", navDataItem.IndexOf("/M", StringComparison.Ordinal), StringComparison.Ordinal) < 0 Then
                                    inputFlightLevel = CInt(navDataItem.Substring(navDataItem.IndexOf("/M", StringComparison.Ordinal)).Substring(navDataItem.IndexOf("F", navDataItem.IndexOf("/M", StringComparison.Ordinal), StringComparison.Ordinal) - navDataItem.IndexOf("/M", StringComparison.Ordinal) + 1).ToUpper().Replace("L", ""))
                                    inputAtcFlightLevel = inputFlightLevel
                                End If
                                navDataItem = navDataItem.Substring(0, navDataItem.IndexOf("/M", StringComparison.Ordinal))
                                holdShortOnPoint = ""
                                Continue Do
                            End If
                        ElseIf navDataItem.IndexOf("/K", System.StringComparison.Ordinal) >= 0 Then
                            ' Example: "P1/K0830S1100" passes 1100 to GetFL for the level; the Z
                            ' marker is set and stays for later rows until another group clears
                            ' it.
                            If navDataItem.IndexOf("S", navDataItem.IndexOf("/K", StringComparison.Ordinal), StringComparison.Ordinal) >= 0 Then
                                If navDataItem.IndexOf("VFR", navDataItem.IndexOf("/K", StringComparison.Ordinal), StringComparison.Ordinal) < 0 Then
                                    inputFlightLevel = PPSData.FastroutingData.Common.GetFL(CInt(navDataItem.Substring(navDataItem.IndexOf("/K", StringComparison.Ordinal)).Substring(navDataItem.IndexOf("S", navDataItem.IndexOf("/K", StringComparison.Ordinal), StringComparison.Ordinal) - navDataItem.IndexOf("/K", StringComparison.Ordinal) + 1)))
                                    inputAtcFlightLevel = inputFlightLevel
                                End If
                                navDataItem = navDataItem.Substring(0, navDataItem.IndexOf("/K", StringComparison.Ordinal))
                                holdShortOnPoint = "Z"
                                Continue Do
                            End If
                        ElseIf NavigationDataHelper.Instance(_navDataSet).IsAirway(navDataItem) Then
                            legAirwayLabel = navDataItem
                        ElseIf navDataItem <> "DCT" Then
                            'Treat as plain point
                            legLastPointOnRoute = navDataItem
                            ' The first plain point is written at once and then cleared, so the
                            ' block after the loop does not write it again.
                            PPSData.FastroutingData.RouteData.AddToRouteDS(_routeDataSet, legAirwayLabel, legLastPointOnRoute, inputFlightLevel.ToString, inputAtcFlightLevel.ToString, 0, holdShortOnPoint)
                            legLastPointOnRoute = ""
                        End If
                    End If

                    If Not isFirstPoint Then
                        ' Later tokens: DCT resets the label, and standalone groups or suffixed
                        ' points update the levels.
                        If navDataItem = "DCT" Then
                            legAirwayLabel = navDataItem
                        ElseIf (navDataItem.StartsWith("/N")) AndAlso navDataItem.Length > 8 AndAlso navDataItem.Substring(6, 1) = "F" Then
                            inputFlightLevel = CInt(navDataItem.Substring(7).ToUpper.Replace("L", ""))
                            inputAtcFlightLevel = inputFlightLevel
                            holdShortOnPoint = ""
                        ElseIf (navDataItem.StartsWith("/M")) AndAlso navDataItem.Length > 7 AndAlso navDataItem.Substring(5, 1) = "F" Then
                            inputFlightLevel = CInt(navDataItem.Substring(6))
                            inputAtcFlightLevel = inputFlightLevel
                            holdShortOnPoint = ""
                        ElseIf i = navDataArray.Length - 1 AndAlso NavigationDataHelper.Instance(_navDataSet).IsStar(navDataItem, inputDestinationAirport.Id) Then
                            _star = GetSTARFromId(inputDestinationAirport.Id, navDataItem)
                            If Not _star Is Nothing Then
                                ' By default the route joins the STAR at its first point.
                                arrivalToAdd = _star.FirstPoint.ID
                                Dim seeSTARLastPoint As Boolean = True
                                ' Decides whether a STAR point or the STAR token itself is written
                                ' as the last point.
                                If NavigationDataHelper.Instance(_navDataSet).FindNavMapItemOnAirwayFromNAV2(CStr(isFirstPoint), legAirwayLabel) Is Nothing AndAlso Not NavigationDataHelper.Instance(_navDataSet).FindNavMapItemOnAirwayFromNAV2(navDataItem, legAirwayLabel) Is Nothing Then
                                    seeSTARLastPoint = False
                                End If

                                If seeSTARLastPoint Then
                                    Dim seeStarPoints = _star.ArrPoints
                                    ' If the previously written point lies on the STAR, the route
                                    ' joins there instead of at the first point.
                                    If seeStarPoints.Any(Function(s) s.ID = arrivalLastPointOnRoute) Then
                                        arrivalToAdd = arrivalLastPointOnRoute
                                    End If

                                    If Not _arrivalPoints.ContainsKey(arrivalToAdd) Then _arrivalPoints.Add(arrivalToAdd, _star)
                                Else
                                    arrivalToAdd = navDataItem
                                End If

                                legLastPointOnRoute = arrivalToAdd
                                ' Writes a row only when the table has rows and the last row's
                                ' column 1 differs from the joining point, so the join is not
                                ' repeated; on an empty table nothing is written.
                                If _routeDataSet.Tables(0).Rows.Count >= 1 Then
                                    If _routeDataSet.Tables(0).Rows(_routeDataSet.Tables(0).Rows.Count - 1).Item(1) <> legLastPointOnRoute Then
                                        PPSData.FastroutingData.RouteData.AddToRouteDS(_routeDataSet, legAirwayLabel, legLastPointOnRoute, inputFlightLevel.ToString, inputAtcFlightLevel.ToString, 0, holdShortOnPoint)
                                    End If
                                End If
                            End If

                            ' Cleared so that nothing more is written for this token after the
                            ' loop.
                            legAirwayLabel = "DCT"
                            legLastPointOnRoute = ""
                        ElseIf navDataItem.IndexOf("/N", System.StringComparison.Ordinal) >= 0 Then
                            ' In later tokens VFR after /N sets level 30 and is tested before the
                            ' F, the reverse of the first-token order.
                            If navDataItem.IndexOf("VFR", navDataItem.IndexOf("/N", StringComparison.Ordinal), StringComparison.Ordinal) >= 0 Then
                                inputFlightLevel = 30
                                inputAtcFlightLevel = inputFlightLevel
                                navDataItem = navDataItem.Substring(0, navDataItem.IndexOf("/N", StringComparison.Ordinal))
                                holdShortOnPoint = ""
                            Else
                                If navDataItem.IndexOf("F", navDataItem.IndexOf("/N", StringComparison.Ordinal), StringComparison.Ordinal) < 0 Then
                                    ' A /N with neither VFR nor F after it drops the token: no
                                    ' point is set, so no row is written.
                                    Exit Do
                                Else
                                    inputFlightLevel = CInt(navDataItem.Substring(navDataItem.IndexOf("/N", StringComparison.Ordinal)).Substring(navDataItem.IndexOf("F", navDataItem.IndexOf("/N", StringComparison.Ordinal), StringComparison.Ordinal) - navDataItem.IndexOf("/N", StringComparison.Ordinal) + 1).ToUpper().Replace("L", ""))
                                    inputAtcFlightLevel = inputFlightLevel
                                    navDataItem = navDataItem.Substring(0, navDataItem.IndexOf("/N", StringComparison.Ordinal))
                                    holdShortOnPoint = ""
                                End If
                            End If
                            Continue Do
                        ElseIf navDataItem.IndexOf("/M", System.StringComparison.Ordinal) >= 0 Then
                            If navDataItem.IndexOf("F", navDataItem.IndexOf("/M", StringComparison.Ordinal), StringComparison.Ordinal) < 0 Then
                                Exit Do
                            Else
                                ' Unlike the /N branch, no "L" is removed before conversion.
                                inputFlightLevel = CInt(navDataItem.Substring(navDataItem.IndexOf("/M", StringComparison.Ordinal)).Substring(navDataItem.IndexOf("F", navDataItem.IndexOf("/M", StringComparison.Ordinal), StringComparison.Ordinal) - navDataItem.IndexOf("/M", StringComparison.Ordinal) + 1))
                                inputAtcFlightLevel = inputFlightLevel
                                navDataItem = navDataItem.Substring(0, navDataItem.IndexOf("/M", StringComparison.Ordinal))
                                holdShortOnPoint = ""
                            End If
                            Continue Do
                        ElseIf navDataItem.IndexOf("/K", System.StringComparison.Ordinal) >= 0 Then
                            If navDataItem.IndexOf("S", navDataItem.IndexOf("/K", StringComparison.Ordinal), StringComparison.Ordinal) < 0 Then
                                Exit Do
                            Else
                                ' Same /K parsing as for the first token, with GetFL on the value
                                ' after S.
                                inputFlightLevel = PPSData.FastroutingData.Common.GetFL(CInt(navDataItem.Substring(navDataItem.IndexOf("/K", StringComparison.Ordinal)).Substring(navDataItem.IndexOf("S", navDataItem.IndexOf("/K", StringComparison.Ordinal), StringComparison.Ordinal) - navDataItem.IndexOf("/K", StringComparison.Ordinal) + 1)))
                                inputAtcFlightLevel = inputFlightLevel
                                navDataItem = navDataItem.Substring(0, navDataItem.IndexOf("/K", StringComparison.Ordinal))
                                holdShortOnPoint = "Z"
                            End If
                            Continue Do
                        ElseIf navDataItem.IndexOf("/F", System.StringComparison.Ordinal) >= 0 Then
                            inputFlightLevel = CInt(navDataItem.Substring(navDataItem.IndexOf("/F", StringComparison.Ordinal)).Replace("/F", "").ToUpper().Replace("L", ""))
                            inputAtcFlightLevel = inputFlightLevel
                            navDataItem = navDataItem.Substring(0, navDataItem.IndexOf("/F", StringComparison.Ordinal))
                            holdShortOnPoint = ""
                            Continue Do
                        Else
                            If NavigationDataHelper.Instance(_navDataSet).IsAirway(navDataItem) Then
                                legAirwayLabel = navDataItem
                            Else
                                ' Short tokens such as "AB123" or "A123" count as an airway label
                                ' unless the navigation data knows them as a NAV point.
                                If (navDataItem.Length = 5 AndAlso IsNumeric(navDataItem.Substring(2))) OrElse (navDataItem.Length = 4 AndAlso IsNumeric(navDataItem.Substring(1))) Then
                                    If Not NavigationDataHelper.Instance(_navDataSet).IsNAV(navDataItem) Then
                                        legAirwayLabel = navDataItem
                                    Else
                                        legLastPointOnRoute = navDataItem
                                    End If
                                Else
                                    legLastPointOnRoute = navDataItem
                                End If
                                ' For a coordinate token the position comes from the PDP start
                                ' data when the flight is a PDP flight, the name matches and both
                                ' stored coordinates are non-zero; otherwise it is parsed from the
                                ' token. The row still receives the token text.
                                If clsPosition.IsPosition(legLastPointOnRoute) Then
                                    Dim tempPosition As clsPosition
                                    If PPSData.FastroutingData.StartData.IsPDPFlight AndAlso PPSData.FastroutingData.StartData.PDPPointName = legLastPointOnRoute AndAlso Math.Abs(PPSData.FastroutingData.StartData.PDPPointLat) > Double.Epsilon AndAlso Math.Abs(PPSData.FastroutingData.StartData.PDPPointLon) > Double.Epsilon Then
                                        tempPosition = New clsPosition(PPSData.FastroutingData.StartData.PDPPointLat, PPSData.FastroutingData.StartData.PDPPointLon)
                                    Else
                                        tempPosition = clsPosition.GetPositionFromString(legLastPointOnRoute)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    Exit Do
                Loop

                ' Writes the row for any point set in this token's pass.
                If legLastPointOnRoute <> "" Then
                    ' Points starting with STAY are always reached DCT, whatever airway preceded
                    ' them.
                    If legLastPointOnRoute.ToUpper().StartsWith("STAY") Then
                        legAirwayLabel = "DCT"
                    End If
                    PPSData.FastroutingData.RouteData.AddToRouteDS(_routeDataSet, legAirwayLabel, legLastPointOnRoute, inputFlightLevel.ToString, inputAtcFlightLevel.ToString, 0, holdShortOnPoint)
                    ' Remembered so a closing STAR can join at this point.
                    arrivalLastPointOnRoute = legLastPointOnRoute
                    legLastPointOnRoute = ""
                    ' The airway label applies to one following point only.
                    legAirwayLabel = "DCT"
                End If
                ' First-token rules apply only to index 0, even when that token wrote no row.
                isFirstPoint = False
            Next

            Return _routeDataSet

        Catch ex As Exception
            ' Wraps any failure, including a non-numeric level in CInt, with the method name.
            Throw New Exception("clsSQLData - GetRouteFromATCRoute", ex)
        End Try

    End Function

    ''' <summary>
    ''' The cache is keyed by SID last point ID, so a hit needs sidId to equal such a key and the
    ''' airport to match; otherwise the navigation data is asked.
    ''' </summary>
    Private Function GetSIDFromId(airportId As String, sidId As String) As clsSidData
        If _departurePoints.ContainsKey(sidId) Then
            Dim sidData = _departurePoints(sidId)
            If sidData.AptId = airportId Then Return sidData
        End If

        Return NavigationDataHelper.Instance(_navDataSet).GetSIDDataFromId(sidId, airportId)
    End Function

    ''' <summary>
    ''' Returns a cached STAR only when its key and airport both match; otherwise asks the
    ''' navigation data.
    ''' </summary>
    Private Function GetSTARFromId(airportId As String, starId As String) As clsStarData
        If _arrivalPoints.ContainsKey(starId) Then
            Dim starData = _arrivalPoints(starId)
            If starData.AptId = airportId Then Return starData
        End If

        Return NavigationDataHelper.Instance(_navDataSet).GetSTARDataFromId(starId, airportId)
    End Function

    ''' <summary>
    ''' Returns the SID when the uppercased first token is a SID of the departure airport, else
    ''' Nothing; a leading DCT is not skipped here.
    ''' </summary>
    Public Function GetSIDFromATCRoute(departure As clsAPT, atcRoute As String) As clsSidData
        Try
            Dim firstNavDataArray() As String
            Dim firstPoint As String

            firstNavDataArray = atcRoute.Split(New Char() {" "c})

            If firstNavDataArray.Length > 0 Then
                firstPoint = firstNavDataArray(0).ToUpper
                If NavigationDataHelper.Instance(_navDataSet).IsSid(firstPoint, departure.Id) Then
                    Return GetSIDFromId(departure.Id, firstPoint)
                End If
            End If

            Return Nothing

        Catch ex As Exception
            Throw New Exception("clsSQLData - GetSIDFromATCRoute", ex)
        End Try
    End Function

    ''' <summary>
    ''' Needs at least two tokens, so a one-token route yields Nothing; the uppercased last token
    ''' must be a STAR of the destination.
    ''' </summary>
    Public Function GetSTARFromATCRoute(destination As clsAPT, atcRoute As String) As clsStarData
        Try
            Dim navDataArray() As String
            Dim arrivalId As String

            navDataArray = atcRoute.Split(New Char() {" "c})

            If navDataArray.Length > 1 Then
                arrivalId = navDataArray(navDataArray.Length - 1).ToUpper
                If NavigationDataHelper.Instance(_navDataSet).IsStar(arrivalId, destination.Id) Then Return GetSTARFromId(destination.Id, arrivalId)
            End If

            Return Nothing

        Catch ex As Exception
            Throw New Exception("clsSQLData - GetSTARFromATCRoute", ex)
        End Try
    End Function

End Class
