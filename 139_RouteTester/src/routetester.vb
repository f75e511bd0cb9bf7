' Builds ICAO-style ATC flight plan messages and passes them to the WebTestRoute window for
' validation. One RouteTester exists per navigation data set. It resolves departure and
' destination airports from the user's airport file or the navigation database, derives speed and
' level, and writes each message item in a fixed order. There are two builders: one works from
' legacy aircraft data plus a free route string, the other from a structured flight log whose
' equipment, surveillance, wake category and Item 18 fields are mapped to letter codes here. Both
' builders call LoadAPTs first and then read the shared DepartureAirport and DestinationAirport
' properties, so those properties hold whatever the last call loaded.
Imports System.Collections.Generic
Imports System.Windows.Forms

Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference
Imports SelnoTix.Domain.ASInterfaces.EntityInterfaces

Public Class RouteTester
    ''' <summary>
    ''' Key under which this instance is registered in m_Instances; it is also handed to the
    ''' navigation helper, the route validator and every test window this class opens.
    ''' </summary>
    Private NavDataSet As INAVDataSet

    ''' <summary>
    ''' When True, both GetATCFPL overloads write ZZZZ instead of the departure airport Id and add
    ''' "DEP/" plus the upper-cased airport name to Item 18. The instance is shared per data set, so
    ''' the flag stays set for every later call until reset.
    ''' </summary>
    Public ShouldZZZZBeUsedAsDepartureAirportDesignator As Boolean = False
    ''' <summary>
    ''' Destination counterpart of the flag above: it writes ZZZZ in the destination item and adds
    ''' "DEST/" plus the upper-cased airport name to Item 18.
    ''' </summary>
    Public ShouldZZZZBeUsedAsDestinationAirportDesignator As Boolean = False

    ''' <summary>
    ''' Filled by LoadAPTs from an ICAO code. The builders read Id and Name from these properties,
    ''' so a failed lookup leaves Nothing, the build throws, and the error handler runs, giving a
    ''' Nothing result.
    ''' </summary>
    Private Property DepartureAirport As SelnoTix.Legacy.NavItems.clsAPT
    Private Property DestinationAirport As SelnoTix.Legacy.NavItems.clsAPT
    ''' <summary>
    ''' Assigned only when LoadAPTs receives a non-empty code. Every call in this class passes "",
    ''' so these properties keep any earlier value.
    ''' </summary>
    Private Property Alternate1Airport As SelnoTix.Legacy.NavItems.clsAPT
    Private Property Alternate2Airport As SelnoTix.Legacy.NavItems.clsAPT

    Private Property DepartureAirportIcaoCode As String
    Private Property DestinationAirportIcaoCode As String

    ''' <summary>
    ''' Level chosen by the fallback chain in the private TestRoute; it feeds the cruise speed
    ''' lookup and the plan build.
    ''' </summary>
    Private Property OrigFlightLevel As Integer
    Private Property Speed As Integer

    ''' <summary>
    ''' Cache of the user's airport file, filled on the first GetUserApt call and reused for later
    ''' calls as long as it is non-empty.
    ''' </summary>
    Private Property UserAptList As New List(Of SelnoTix.Legacy.MapItems.clsMapItem)

    Private _NavDataHelperInstance As NavigationDataHelper
    ''' <summary>
    ''' Navigation helper for this instance's data set, obtained once in the constructor and used to
    ''' replace pseudo waypoints.
    ''' </summary>
    Public ReadOnly Property NavDataHelperInstance As NavigationDataHelper
        Get
            Return _NavDataHelperInstance
        End Get
    End Property

    ''' <summary>
    ''' Fallbacks used only when no aircraft object is present: flight level 300 and 400 kt.
    ''' </summary>
    Private Const DefaultFlightlevel As Integer = 300
    Private Const DefaultSpeed As Integer = 400

    ''' <summary>
    ''' Protected, so callers obtain instances through Instance and share one object per data set.
    ''' </summary>
    Protected Sub New(ByVal navDataSet As INAVDataSet)
        Me.NavDataSet = navDataSet

        _NavDataHelperInstance = NavigationDataHelper.Instance(Me.NavDataSet)
    End Sub

    ''' <summary>
    ''' One RouteTester per navigation data set, created on first request and kept for the life of
    ''' the process.
    ''' </summary>
    Private Shared m_Instances As New Dictionary(Of INAVDataSet, RouteTester)

    ''' <summary>
    ''' Returns the existing tester for this data set or creates and registers a new one. Repeated
    ''' calls with the same data set return the same object, so its ZZZZ flags, airport properties
    ''' and user airport cache are shared by all those callers.
    ''' </summary>
    Public Shared Function Instance(ByVal navDataSet As INAVDataSet) As RouteTester

        If Not m_Instances.ContainsKey(navDataSet) Then
            m_Instances.Add(navDataSet, New RouteTester(navDataSet))
        End If

        Return m_Instances.Item(navDataSet)
    End Function

    ''' <summary>
    ''' Raised again from DoShowViaNotViaForm when a test window asks for its via/not-via form, so
    ''' the host handles it through this instance.
    ''' </summary>
    Public Event ShowViaNotViaForm(ByVal Type As String, ByVal Points As List(Of String))
    ''' <summary>
    ''' Returns "" for an empty aircraft id without opening a window. Otherwise it loads the
    ''' aircraft data for the user and hands everything to the overload that takes aircraft data. A
    ''' thread abort is swallowed without a report; any other exception goes to the error handler
    ''' and the result is Nothing.
    ''' </summary>
    Public Function TestRoute(ByVal User As ASInterfaces.UserInterfaces.IUser,
                ByVal aircraftId As String,
                ByVal FL As Integer,
                ByVal Adep As SelnoTix.Legacy.NavItems.clsAPT,
                ByVal Dest As SelnoTix.Legacy.NavItems.clsAPT,
                ByVal Route As String,
                ByVal STD As Date,
                ByVal EET As TimeSpan,
                ByVal FlightRules As EDTOATCFlightRules) As String

        Try
            Dim aircraft As PPSData.clsAcftData
            If (String.IsNullOrEmpty(aircraftId)) Then
                Return (String.Empty)
            End If

            aircraft = New PPSData.clsAcftData
            aircraft.Load(User, aircraftId)

            ' Stored here, but GetATCFPL later reloads both airports by their Id through LoadAPTs.
            DepartureAirport = Adep
            DestinationAirport = Dest

            If (aircraft IsNot Nothing) Then
                Return TestRoute(User, aircraft, FL, DepartureAirport, DestinationAirport, Route, STD, EET, FlightRules)
            End If

        Catch ex As Threading.ThreadAbortException

        Catch ex As Exception
            Call ErrorHandler.ErrorHandler.CatchError(ex.ToString)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Settles the flight level and speed, swaps user waypoints for coordinates, builds the plan
    ''' and opens the test window non-modally. Because WaitForResult is False, the returned string
    ''' is "" whether the window is new or reused. Exceptions are reported and "" is returned.
    ''' </summary>
    Private Function TestRoute(ByVal User As ASInterfaces.UserInterfaces.IUser,
                               ByVal airCraft As PPSData.clsAcftData,
                               ByVal FL As Integer,
                               ByVal Adep As SelnoTix.Legacy.NavItems.clsAPT,
                               ByVal Dest As SelnoTix.Legacy.NavItems.clsAPT,
                               ByVal Route As String,
                               ByVal STD As Date,
                               ByVal EET As TimeSpan,
                               ByVal FlightRules As EDTOATCFlightRules) As String

        Dim strRet As String = ""

        Try
            OrigFlightLevel = FL

            If OrigFlightLevel = 0 Then
                '  Flightlevel couldn't be extracted -> Try to extract from the route first Cruise
                OrigFlightLevel = GetFLFromRoute(Route)
                If OrigFlightLevel = 0 Then
                    '  Flightlevel still not valid -> Last chance to get a reasonable flightlevel
                    '  from the aircraft
                    '  If this is also not successful a default value will be used
                    If airCraft Is Nothing Then
                        OrigFlightLevel = DefaultFlightlevel
                    Else
                        OrigFlightLevel = GetFLFromAircraft(airCraft)
                    End If
                End If
            End If

            ' With no aircraft object, 400 kt is used. Otherwise the speed comes from the
            ' aircraft's cruise table at the chosen level.
            If airCraft Is Nothing Then
                Speed = DefaultSpeed
            Else
                Speed = airCraft.GetCruiseSpeed(OrigFlightLevel)

                ' Zero is raised as an error, so no plan is built or tested; the catch below
                ' reports it and the method returns "".
                If Speed = 0 Then
                    'The aircraft type wasn´t found in the ACFT table in CMS -> There´s no cruise table
                    Throw New Exception("Speed = 0, Aircraft Is Not Nothing, Setting Speed = Acft.GetCruiseSpeed(" & OrigFlightLevel.ToString & ") resulted in Zero Speed")
                End If

            End If

            ' User waypoints are marked with "*"; they are swapped for coordinate text so the
            ' message carries positions rather than local identifiers.
            If Route.Contains("*") Then
                Route = ReplaceUserWaypoints(Route)
            End If

            Dim ATCFPL As String

            ' The plan is built from OrigFlightLevel, the level passed in or the one derived above.
            ATCFPL = GetATCFPL(User, airCraft, Adep.Id, Dest.Id, OrigFlightLevel, Route, STD, EET, "", FlightRules)

            ' Opens or reuses the test window without waiting for a result.
            strRet = TestRoute(User, ATCFPL, False, False)

        Catch ex As Threading.ThreadAbortException
            Return strRet
        Catch ex As Exception
            Call ErrorHandler.ErrorHandler.CatchError(ex.ToString)

        End Try

        Return strRet
    End Function

    ''' <summary>
    ''' Walks every user waypoint that has a position, adds a leading "*" to its Id if missing, and
    ''' replaces each occurrence in the route with coordinate text. For example, "DCT *HOME DCT"
    ''' becomes "DCT 47N011E DCT" when the position formats to "47N011E". Waypoints without a
    ''' position are skipped, so their "*" markers remain in the route.
    ''' </summary>
    Private Function ReplaceUserWaypoints(ByVal route As String) As String
        Dim routeWithValidUserWaypoints As String = route

        For Each wp In PPSData.FastroutingData.DataLists.UDWPList
            If wp IsNot Nothing AndAlso wp.Position IsNot Nothing Then
                Dim internWaypoint As String = wp.Id
                If internWaypoint.StartsWith("*") = False Then
                    internWaypoint = "*" & internWaypoint
                End If

                If routeWithValidUserWaypoints.Contains(internWaypoint) Then
                    routeWithValidUserWaypoints = routeWithValidUserWaypoints.Replace(internWaypoint, GetLatLonNotation(wp.Position))
                End If
            End If
        Next

        Return routeWithValidUserWaypoints
    End Function


    ''' <summary>
    ''' Returns "" for a missing position. Otherwise it takes the decimal-degree text with all
    ''' blanks removed.
    ''' </summary>
    Private Function GetLatLonNotation(ByVal position As SelnoTix.Legacy.Navigation.clsPosition) As String

        If (position Is Nothing) Then
            Return (String.Empty)
        End If

        Dim latLonFormated As String = position.ToString(SelnoTix.Legacy.Navigation.clsPosition.PositionFormats.eDEC_DEGREE).Replace(" ", "")

        ' Only when the text is exactly 11 characters and both hemisphere letters follow "00" are
        ' those zero pairs dropped, so "4700N01100E" becomes "47N011E". Any other length, or
        ' non-zero digits before a letter, is returned unchanged.
        If (latLonFormated.Length = 11) Then
            If (latLonFormated.IndexOf("00N") >= 0 OrElse
                latLonFormated.IndexOf("00S") >= 0) And
               (latLonFormated.IndexOf("00E") >= 0 OrElse
                latLonFormated.IndexOf("00W") >= 0) Then

                latLonFormated = latLonFormated.Replace("00N", "N")
                latLonFormated = latLonFormated.Replace("00S", "S")

                latLonFormated = latLonFormated.Replace("00E", "E")
                latLonFormated = latLonFormated.Replace("00W", "W")
            End If
        End If

        Return (latLonFormated)
    End Function


    ''' <summary>
    ''' Always opens a new window modally rather than reusing an open one. The window shows the
    ''' given plan and the NM errors already received. With ShouldAutoTest the plan text box is
    ''' disabled. AfterTestCompleted runs on the form before ShowDialog displays it.
    ''' </summary>
    Public Sub ShowValidationWindow(ByVal User As ASInterfaces.UserInterfaces.IUser,
                                    ByVal ATCFPL As String,
                                    ByVal NMValidationResult As String,
                                    ByVal NMValidationErrors As List(Of IFPSError),
                                    ByVal NMInputErrors As List(Of InputValidationError),
                                    ByVal ShouldAutoTest As Boolean)

        Try
            Dim f As New WebTestRoute
            f.SetNAVCycle(NavDataSet)
            f.CurrentUser = User

            ' ShowViaNotViaForm is reached through the WebTestRoute type rather than the instance;
            ' DoShowViaNotViaForm relays it as this instance's own event.
            AddHandler WebTestRoute.ShowViaNotViaForm, AddressOf DoShowViaNotViaForm

            ' TestFPL lives on the WebTestRoute type, so it is set here before the form is shown.
            WebTestRoute.TestFPL = ATCFPL
            f.txtFPLText.Text = ATCFPL

            f.txtFPLText.Enabled = Not (ShouldAutoTest)
            f.AutoTest = ShouldAutoTest
            f.KeepOpenIfValidationFails = True

            f.HandleNMFailedResponse(NMValidationErrors, NMInputErrors)

            f.AfterTestCompleted()
            f.ShowDialog()
        Catch ex As Threading.ThreadAbortException

        Catch ex As Exception
            Call ErrorHandler.ErrorHandler.CatchError(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the message as CR LF separated lines: "(FPL-ID-RT", "-TYPE/W-EQUIP/SSR", "-ADEPhhmm",
    ''' "-speedlevel route", "-ADESeet", "-item18 DOF/yymmdd", then ")". Any failure is reported to
    ''' the error handler and Nothing is returned.
    ''' </summary>
    Public Function GetATCFPL(ByVal User As ASInterfaces.UserInterfaces.IUser,
                              ByVal Aircraft As PPSData.clsAcftData,
                              ByVal DepartureAirportIcaoCode As String,
                              ByVal DestinationAirportIcaoCode As String,
                              ByVal Flightlevel As Integer,
                              ByVal ATCRoute As String,
                              ByVal STD As Date,
                              ByVal EET As TimeSpan,
                              ByVal ATCId As String,
                              ByVal FlightRules As EDTOATCFlightRules) As String

        Try

            ' The codes are kept on the instance. LoadAPTs then replaces DepartureAirport and
            ' DestinationAirport, and the Id of the loaded airports, not the argument, is what
            ' gets written.
            Me.DepartureAirportIcaoCode = DepartureAirportIcaoCode
            Me.DestinationAirportIcaoCode = DestinationAirportIcaoCode
            LoadAPTs(User, DepartureAirportIcaoCode, DestinationAirportIcaoCode, "", "")

            ' Speed in knots from the aircraft's cruise table at the requested level; it becomes
            ' the speed in Item 15.
            Dim CruisingSpeed As Integer = Aircraft.GetCruiseSpeed(Flightlevel)
            ' The TimeSpan custom format gives hours and minutes, so 1 h 35 min gives "0135".
            Dim EETTime As String = EET.ToString("hhmm")

            Dim AcftType As String
            Dim OtherInfo As String = ""

            Dim FPL As New Text.StringBuilder

            'Insert the Aircraft Type/WTC, SSR and Equipment from the ACFT table and 
            '        add some Dummy-Data to test it anyway
            Try
                AcftType = Aircraft.GetACType
                ' A blank aircraft id is replaced by the type designator, so with type "B738" the
                ' first line starts "(FPL-B738-".
                If ATCId = "" AndAlso ATCId = "" Then
                    ATCId = AcftType
                End If

                'Insert the (FPL line
                FPL.AppendFormat("(FPL-{0}-{1}{2}{3}", ATCId, GetFlightRulesAsString(FlightRules), Aircraft.GetTOF, vbCrLf)
                FPL.AppendFormat("-{0}/{1}-{2}/{3}{4}", AcftType, Aircraft.GetWTC, Aircraft.GetEquip, Aircraft.GetSSR, vbCrLf)

                OtherInfo = Aircraft.GetOtherInfo

            Catch
                ' Dummy values give "(FPL-TST001-IG" and "-B735/M-SHRYWDIG/S", so a message can
                ' still be produced when the aircraft getters throw.
                FPL.AppendFormat("(FPL-{0}-{1}{2}{3}", "TST001", "I", "G", vbCrLf)
                FPL.AppendFormat("-{0}/{1}-{2}/{3}{4}", "B735", "M", "SHRYWDIG", "S", vbCrLf)
            End Try

            'Get the STD and format it to UTC the correct way
            If (STD = Nothing) Then
                ' An unset Date (Nothing, i.e. Date.MinValue) becomes the current UTC time plus
                ' one hour. Both the departure time and DOF come from this value.
                STD = DateTime.UtcNow.AddHours(1)
            End If

            Dim ADEPIcaoCode As String = DepartureAirport.Id
            Dim ADEPName As String = ""
            If ShouldZZZZBeUsedAsDepartureAirportDesignator = True Then
                ADEPIcaoCode = "ZZZZ"
                ADEPName = "DEP/" & DepartureAirport.Name.ToUpperInvariant()
            End If

            ' Departure item: designator plus STD as HHmm, for example "-ABCD0930".
            FPL.AppendFormat("-{0}{1}{2}", ADEPIcaoCode, STD.ToString("HHmm"), vbCrLf)

            Dim CruiseTable As String
            ' Name of the first cruise table that contains a point of the route. Only "Z" changes
            ' the output; it selects the metric groups below.
            CruiseTable = GetInitialCruiseTable(User, DepartureAirport, DestinationAirport, ATCRoute, Flightlevel)

            ' Flight rules Y get "/N0180 VFR" appended to the route before pseudo waypoints are
            ' replaced, so the suffix also goes through that replacement.
            If FlightRules = EDTOATCFlightRules.Y Then
                ATCRoute &= "/N0180 VFR"
            End If

            Dim SpeedAnZ As String
            Dim FlightLevelAnZ As String

            Dim SpeedFlightlevelFormatANZ As String
            Dim SpeedFlightlevelFormatMETRIC As String

            If CruiseTable = "Z" Then
                'Calculate the metric Speed
                SpeedAnZ = "0000" & GetSpeedKmt(CruisingSpeed).ToString
                SpeedAnZ = SpeedAnZ.Substring(SpeedAnZ.Length - 4, 4)

                Dim altitudeMeters As Integer = SelnoTix.Business.Logic.Aviation.Route.Parsing.GetAltitudeMeters(Flightlevel)
                FlightLevelAnZ = "0000" & altitudeMeters.ToString
                FlightLevelAnZ = FlightLevelAnZ.Substring(FlightLevelAnZ.Length - 4, 4)

                SpeedFlightlevelFormatANZ = "K{0}S{1}"
                SpeedFlightlevelFormatMETRIC = "K{0} {1}"
            Else
                'Calculate the SpeedFlightlevel anz
                SpeedAnZ = "0000" & CruisingSpeed.ToString
                SpeedAnZ = SpeedAnZ.Substring(SpeedAnZ.Length - 4, 4)
                FlightLevelAnZ = "000" & Flightlevel.ToString
                FlightLevelAnZ = FlightLevelAnZ.Substring(FlightLevelAnZ.Length - 3, 3)

                SpeedFlightlevelFormatANZ = "N{0}F{1}"
                SpeedFlightlevelFormatMETRIC = "N{0} {1}"
            End If

            ATCRoute = ReplacePseudoWaypoints(ATCRoute)

            'Insert the initial cruise table
            Dim SpeedFlightlevel As String = String.Format(SpeedFlightlevelFormatANZ, SpeedAnZ, FlightLevelAnZ)

            If FlightRules = EDTOATCFlightRules.I OrElse FlightRules = EDTOATCFlightRules.Y Then
                'Insert the initial cruise table
                FPL.AppendFormat("-{0} {1}{2}", SpeedFlightlevel, ATCRoute, vbCrLf)
            Else
                'If FlightRule Is VFR -> Change delimeter in the atc route from "DCT" to "VFR", otherwise Euro-Control will reject it
                If FlightRules = EDTOATCFlightRules.Z Then
                    ' For Z, the first navaid gets the IFR change, e.g. "DCT ABC DCT" becomes "DCT
                    ' ABC/N0450F350 IFR DCT".
                    ATCRoute = InsertIFRChangeInATCRoute(SpeedFlightlevel, ATCRoute)
                End If

                ' V and Z routes start with the speed and the word VFR, e.g. "N0450 VFR" or "K0833
                ' VFR".
                SpeedFlightlevel = String.Format(SpeedFlightlevelFormatMETRIC, SpeedAnZ, "VFR")

                'Insert the initial cruise table
                FPL.AppendFormat("-{0} {1}{2}", SpeedFlightlevel, ATCRoute, vbCrLf)
            End If


            'Add the other information (Item 18)
            Dim ADESTIcaoCode As String = DestinationAirport.Id
            Dim ADESTName As String = ""
            If ShouldZZZZBeUsedAsDestinationAirportDesignator = True Then
                ADESTIcaoCode = "ZZZZ"
                ADESTName = "DEST/" & DestinationAirport.Name.ToUpperInvariant()
            End If

            ' Destination item: designator plus EET, for example "-WXYZ0135".
            FPL.AppendFormat("-{0}{1}{2}", ADESTIcaoCode, EETTime, vbCrLf)

            ' DEP/ and DEST/ are appended only if the upper-cased OtherInfo does not already
            ' contain them. The names are upper-cased when built, so a differently cased copy in
            ' Item 18 is still detected.
            If ShouldZZZZBeUsedAsDepartureAirportDesignator = True Then
                If OtherInfo = "" Then
                    OtherInfo = ADEPName
                Else
                    If Not OtherInfo.ToUpperInvariant().IndexOf(ADEPName) >= 0 Then
                        OtherInfo = OtherInfo.TrimEnd() & " " & ADEPName
                    End If
                End If
            End If
            If ShouldZZZZBeUsedAsDestinationAirportDesignator = True Then
                If OtherInfo = "" Then
                    OtherInfo = ADESTName
                Else
                    If Not OtherInfo.ToUpperInvariant().IndexOf(ADESTName) >= 0 Then
                        OtherInfo = OtherInfo.TrimEnd() & " " & ADESTName
                    End If
                End If
            End If


            ' With an empty Item 18, "-" is followed directly by "DOF/" and six date digits.
            If OtherInfo = "" Then
                FPL.Append("-")
            Else
                FPL.AppendFormat("-{0} ", OtherInfo)
            End If

            'DOF is the last part
            FPL.AppendFormat("DOF/{0}{1}", STD.ToString("yyMMdd"), vbCrLf)

            'End Line
            FPL.Append(")")

            ' NUL characters anywhere in the built text are removed before returning.
            Return FPL.ToString.Replace(Chr(0), "")

        Catch ex As Threading.ThreadAbortException

        Catch ex As Exception
            Call ErrorHandler.ErrorHandler.CatchError(ex)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Delegates to the shared navigation helper for this data set.
    ''' </summary>
    Private Function ReplacePseudoWaypoints(ByVal atcRoute As String) As String

        Return NavDataHelperInstance.ReplacePseudoWaypoints(atcRoute)
    End Function

    ''' <summary>
    ''' Returns the trimmed route unchanged when it already contains " IFR " or has no blank, and
    ''' returns an empty or Nothing route as is. Otherwise it scans blank-terminated tokens from the
    ''' left for the first one that is not "DCT" and that IsNAV accepts. Each occurrence of that
    ''' token text is then replaced with "TOKEN/group IFR".
    ''' </summary>
    Private Function InsertIFRChangeInATCRoute(ByVal speedFlightlevel As String, ByVal atcRoute As String) As String
        Dim ModifiedRoute As String = atcRoute

        If (String.IsNullOrEmpty(atcRoute) = True) Then
            Return (ModifiedRoute)
        End If

        ModifiedRoute = ModifiedRoute.Trim()

        If (ModifiedRoute.IndexOf(" IFR ", StringComparison.Ordinal) >= 0) Then
            Return (ModifiedRoute)
        End If

        Dim indexFirstBlank As Integer = ModifiedRoute.IndexOf(" ", StringComparison.Ordinal)

        If (indexFirstBlank < 0) Then
            Return (ModifiedRoute)
        End If

        Dim navFound As Boolean = False
        Dim startIndex As Integer = 0
        Dim lastNavFound As String = String.Empty

        Do While (navFound = False)
            ' Token between the previous blank and the next one; startIndex then moves past that
            ' blank.
            lastNavFound = ModifiedRoute.Substring(startIndex, (indexFirstBlank - startIndex)).Trim()

            If (lastNavFound <> "DCT") AndAlso (NavigationDataHelper.Instance(NavDataSet).IsNAV(lastNavFound)) Then
                navFound = True
            End If

            startIndex = indexFirstBlank + 1
            indexFirstBlank = ModifiedRoute.IndexOf(" ", startIndex, StringComparison.Ordinal)
        Loop

        If (String.IsNullOrEmpty(lastNavFound) = False) Then
            Dim navReplacement As String = $"{lastNavFound}/{speedFlightlevel} IFR"
            ModifiedRoute = ModifiedRoute.Replace(lastNavFound, navReplacement)
        End If

        Return (ModifiedRoute)
    End Function

    ''' <summary>
    ''' Maps Y, Z and V to their letters; every other value is written as "I".
    ''' </summary>
    Private Function GetFlightRulesAsString(ByVal flightRules As EDTOATCFlightRules) As String

        Select Case (flightRules)
            Case EDTOATCFlightRules.Y
                Return ("Y")

            Case EDTOATCFlightRules.Z
                Return ("Z")

            Case EDTOATCFlightRules.V
                Return ("V")

            Case Else
                Return ("I")

        End Select
    End Function

    ''' <summary>
    ''' Same message layout as the legacy builder, with each item taken from the flight log. Item 15
    ''' comes from GetATCRoute, EET from the actual flight time, and Item 18 from the stored ATC
    ''' fields. Failures are reported and Nothing is returned.
    ''' </summary>
    Public Function GetATCFPL(ByVal User As ASInterfaces.UserInterfaces.IUser,
                              ByVal flightLog As EDTOFlightLog) As String

        Dim FPL As New Text.StringBuilder
        Try
            ' LoadAPTs must run before DepartureAirport is read below, because it replaces that
            ' property with the airport looked up from this code.
            DepartureAirportIcaoCode = flightLog.FlightSpecification.DepartureAirport.Identifier
            DestinationAirportIcaoCode = flightLog.FlightSpecification.DestinationAirport.Identifier
            LoadAPTs(User, DepartureAirportIcaoCode, DestinationAirportIcaoCode, "", "")

            Dim AcftType As String = flightLog.FlightSpecification.Aircraft.AircraftTypeSpecification.AircraftType.AircraftICAOId

            'Insert the (FPL line
            FPL.AppendFormat("(FPL-{0}-{1}{2}{3}", flightLog.FlightSpecification.ATCCallsign, GetFlightRules(flightLog), GetTypeOfFlight(flightLog), vbCrLf)

            'Insert the Aircraft Type/WTC, Equipment and SSR
            FPL.AppendFormat("-{0}/{1}-{2}/{3}{4}", AcftType, GetWTC(flightLog.FlightSpecification.Aircraft), GetEquipment(flightLog.FlightSpecification.Aircraft), GetSSR(flightLog.FlightSpecification.Aircraft), vbCrLf)

            'Get the STD and format it to UTC the correct way
            Dim STD As Date = flightLog.FlightSpecification.DepartureTime

            Dim ADEPIcaoCode As String = DepartureAirport.Id
            Dim ADEPName As String = ""
            If ShouldZZZZBeUsedAsDepartureAirportDesignator = True Then
                ADEPIcaoCode = "ZZZZ"
                ADEPName = "DEP/" & DepartureAirport.Name.ToUpperInvariant()
            End If
            FPL.AppendFormat("-{0}{1}{2}", ADEPIcaoCode, STD.ToString("HHmm"), vbCrLf)

            Dim sATCRoute As String = GetATCRoute(User, flightLog)
            FPL.AppendFormat("-{0}{1}", sATCRoute, vbCrLf)

            Dim ADESTIcaoCode As String = DestinationAirport.Id
            Dim ADESTName As String = ""
            If ShouldZZZZBeUsedAsDestinationAirportDesignator = True Then
                ADESTIcaoCode = "ZZZZ"
                ADESTName = "DEST/" & DestinationAirport.Name.ToUpperInvariant()
            End If
            ' Actual flight time converted to HHMM, so 95 minutes gives "0135".
            Dim CalculatedEET As String = GetEET(flightLog.FlightTimes.ActualTime)
            FPL.AppendFormat("-{0}{1}{2}", ADESTIcaoCode, CalculatedEET, vbCrLf)


            'Add the other information (Item 18)
            Dim OtherInfo As String = GetOtherInfo(flightLog)
            If ShouldZZZZBeUsedAsDepartureAirportDesignator = True Then
                If OtherInfo = "" Then
                    OtherInfo = ADEPName
                Else
                    If Not OtherInfo.ToUpperInvariant().IndexOf(ADEPName) >= 0 Then
                        OtherInfo = OtherInfo.TrimEnd() & " " & ADEPName
                    End If
                End If
            End If
            If ShouldZZZZBeUsedAsDestinationAirportDesignator = True Then
                If OtherInfo = "" Then
                    OtherInfo = ADESTName
                Else
                    If Not OtherInfo.ToUpperInvariant().IndexOf(ADESTName) >= 0 Then
                        OtherInfo = OtherInfo.TrimEnd() & " " & ADESTName
                    End If
                End If
            End If

            If OtherInfo = "" Then
                FPL.Append("-")
            Else
                FPL.AppendFormat("-{0} ", OtherInfo)
            End If

            'DOF is the last part
            FPL.AppendFormat("DOF/{0}{1}", STD.ToString("yyMMdd"), vbCrLf)

            'End Line
            FPL.Append(")")

            Return FPL.ToString.Replace(Chr(0), "")

        Catch ex As Threading.ThreadAbortException

        Catch ex As Exception
            Call ErrorHandler.ErrorHandler.CatchError(ex)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Removes any speed/level group already at the start of the stored route, works out the cruise
    ''' table from the remaining route, and puts a fresh group in front. For example, "N0450" at FL
    ''' 350 gives "N0450F350 DCT ABC", and a VFR flight gives "N0450VFR DCT ABC". A missing true
    ''' airspeed leaves the group starting with the level.
    ''' </summary>
    Private Function GetATCRoute(ByVal user As ASInterfaces.UserInterfaces.IUser, ByVal flightLog As EDTOFlightLog) As String
        If (flightLog Is Nothing) Then
            Return (String.Empty)
        End If

        Dim ATCRoute As String = String.Empty
        Dim tmpSpeedFlightlevel As String
        Dim tmpAtcRoute As String

        Dim tmpAtcRouteWithoutSpeedFlightlevel As String = flightLog.FlightSpecification.FlightRoute.ATCRoute

        ' Stripping first keeps the rebuilt group from appearing twice.
        tmpAtcRouteWithoutSpeedFlightlevel = SelnoTix.Business.Logic.Aviation.Route.Parsing.RemoveSpeedFlightlevelFromStartOfAtcString(tmpAtcRouteWithoutSpeedFlightlevel)

        Dim flightLevel As Integer = flightLog.FlightSpecification.Flightlevel
        Dim initialCruiseTable = GetInitialCruiseTable(user, DepartureAirport, DestinationAirport, tmpAtcRouteWithoutSpeedFlightlevel, flightLevel)

        If (initialCruiseTable = "Z") Then
            tmpSpeedFlightlevel = GetSpeed(flightLog.FlightSpecification.Aircraft)

            If (flightLog.FlightSpecification.IsVFRFlight = True) Then
                tmpAtcRoute = "VFR"
            Else
                Dim altitudeMeters As Integer = SelnoTix.Business.Logic.Aviation.Route.Parsing.GetAltitudeMeters(flightLevel)
                tmpAtcRoute = "0000" & altitudeMeters.ToString()
                ' Metric level: "S" plus the last four digits of the padded altitude in metres
                ' from the parsing helper.
                tmpAtcRoute = "S" & tmpAtcRoute.Substring(tmpAtcRoute.Length - 4, 4)
            End If

            ATCRoute = $"{tmpSpeedFlightlevel}{tmpAtcRoute} {tmpAtcRouteWithoutSpeedFlightlevel}"
        Else
            tmpSpeedFlightlevel = GetSpeed(flightLog.FlightSpecification.Aircraft)

            If (flightLog.FlightSpecification.IsVFRFlight = True) Then
                tmpAtcRoute = "VFR"
            Else
                tmpAtcRoute = "000" & flightLevel.ToString()
                ' Flight level padded to three digits, so 85 gives "F085".
                tmpAtcRoute = "F" & tmpAtcRoute.Substring(tmpAtcRoute.Length - 3, 3)
            End If


            ATCRoute = $"{tmpSpeedFlightlevel}{tmpAtcRoute} {tmpAtcRouteWithoutSpeedFlightlevel}"
        End If

        Return (ATCRoute)
    End Function

    Private Function GetSpeed(ByVal aircraft As EDTOAircraft) As String
        If (aircraft Is Nothing) OrElse (aircraft.TrueAirSpeed Is Nothing) Then
            Return (String.Empty)
        End If

        ' A fractional Mach is taken in hundredths and the value rounded to a whole number, so Mach
        ' takes three digits after M (0.78 and 78 both give "M078"), and km/h or knots take four,
        ' e.g. 450 kt gives "N0450". A missing speed returns "", so the item then starts directly
        ' with the level.
        Dim speed As Integer = CInt(Math.Round(aircraft.TrueAirSpeed.Value, 0))
        ' Any unit other than Mach or km/h is written as knots. Math.Round rounds midpoints to
        ' even, so 450.5 gives 450.
        If (aircraft.TrueAirSpeed.Unit = SpeedUnit.MachNumber) Then
            If (aircraft.TrueAirSpeed.Value Mod 1 <> 0) Then speed = CInt(Math.Round(aircraft.TrueAirSpeed.Value * 100, 0))
            Return ("M" & speed.ToString("D3"))
        ElseIf (aircraft.TrueAirSpeed.Unit = SpeedUnit.KilometersPerHour) Then
            Return ("K" & speed.ToString("D4"))
        Else
            Return ("N" & speed.ToString("D4"))
        End If
    End Function

    ''' <summary>
    ''' Builds the Item 10b surveillance string in a fixed letter order. Mode A and Mode A/C add A
    ''' and C, ADS capabilities add B1, B2, D1, G1, U1, U2, V1 and V2, and the Mode S letters come
    ''' from exact flag combinations. For example, Mode A, Mode A/C and a Mode S transponder with
    ''' identification and pressure altitude only give "ACS". An aircraft without ATC info or
    ''' equipment yields "".
    ''' </summary>
    Private Function GetSSR(ByVal aircraft As EDTOAircraft) As String
        If (aircraft Is Nothing) OrElse (aircraft.AircraftATCInfo Is Nothing) OrElse (aircraft.AircraftATCInfo.AircraftEquipment Is Nothing) Then
            Return (String.Empty)
        End If

        Dim ssrBuilder As New Text.StringBuilder

        If (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeA = True) Then
            ssrBuilder.Append("A")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ADSCapabilities.ADSB1090Out = True) Then
            ssrBuilder.Append("B1")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ADSCapabilities.ADSB1090InOut = True) Then
            ssrBuilder.Append("B2")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeAC = True) Then
            ssrBuilder.Append("C")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ADSCapabilities.ADSCFANS1A = True) Then
            ssrBuilder.Append("D1")
        End If

        ' E is decided without ModeSCapable, unlike H, I, L, P, S and X.
        If (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS IsNot Nothing) Then
            If (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.AircraftIdentification = True) AndAlso
                (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.PressureAltitude = True) AndAlso
                (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.ExtendedSquitterADSB = True) AndAlso
                (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.EnhancedSurveillance = False) Then

                ssrBuilder.Append("E")
            End If
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ADSCapabilities.ADSCATN = True) Then
            ssrBuilder.Append("G1")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS IsNot Nothing) Then
            If (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.ModeSCapable = True) AndAlso
                (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.AircraftIdentification = True) AndAlso
                (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.PressureAltitude = True) AndAlso
                (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.EnhancedSurveillance = True) AndAlso
                (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.ExtendedSquitterADSB = False) Then

                ssrBuilder.Append("H")
            End If

            If (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.ModeSCapable = True) AndAlso
               (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.AircraftIdentification = True) AndAlso
               (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.PressureAltitude = False) AndAlso
               (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.ExtendedSquitterADSB = False) AndAlso
               (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.EnhancedSurveillance = False) Then

                ssrBuilder.Append("I")
            End If
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS IsNot Nothing) Then
            ' L needs every Mode S flag set.
            If (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.ModeSCapable = True) AndAlso
                (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.AircraftIdentification = True) AndAlso
                (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.PressureAltitude = True) AndAlso
                (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.ExtendedSquitterADSB = True) AndAlso
                (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.EnhancedSurveillance = True) Then

                ssrBuilder.Append("L")
            End If
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.NoEquipment = True) Then
            ssrBuilder.Append("N")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS IsNot Nothing) Then
            ' P needs pressure altitude alone. S needs identification and pressure altitude
            ' without extended squitter or enhanced surveillance.
            If (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.ModeSCapable = True) AndAlso
                (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.PressureAltitude = True) AndAlso
                (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.AircraftIdentification = False) AndAlso
                (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.ExtendedSquitterADSB = False) AndAlso
                (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.EnhancedSurveillance = False) Then

                ssrBuilder.Append("P")
            End If

            If (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.ModeSCapable = True) AndAlso
                (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.AircraftIdentification = True) AndAlso
                (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.PressureAltitude = True) AndAlso
                (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.ExtendedSquitterADSB = False) AndAlso
                (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.EnhancedSurveillance = False) Then

                ssrBuilder.Append("S")
            End If
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ADSCapabilities.ADSBUATOut = True) Then
            ssrBuilder.Append("U1")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ADSCapabilities.ADSBUATInOut = True) Then
            ssrBuilder.Append("U2")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ADSCapabilities.ADSVDLMode4Out = True) Then
            ssrBuilder.Append("V1")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ADSCapabilities.ADSVDLMode4OutIn = True) Then
            ssrBuilder.Append("V2")
        End If

        ' X needs a Mode S transponder with no other Mode S flag set.
        If (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS IsNot Nothing) AndAlso
                (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.ModeSCapable = True) AndAlso
                (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.AircraftIdentification = False) AndAlso
                (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.PressureAltitude = False) AndAlso
                (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.ExtendedSquitterADSB = False) AndAlso
                (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS.EnhancedSurveillance = False) Then

            ssrBuilder.Append("X")
        End If

        Return ssrBuilder.ToString()
    End Function

    ''' <summary>
    ''' Builds the Item 10a equipment string in a fixed letter order. S comes from
    ''' StandardEquipment, then A through K, E1 to E3, J1 to J7 and M1 to M3 follow from their
    ''' flags. For example, DME, GNSS, ILS, VHF and PBN give "DGLVR". Missing ATC info or equipment
    ''' yields "".
    ''' </summary>
    Private Function GetEquipment(ByVal aircraft As EDTOAircraft) As String
        If (aircraft Is Nothing) OrElse (aircraft.AircraftATCInfo Is Nothing) OrElse (aircraft.AircraftATCInfo.AircraftEquipment Is Nothing) Then
            Return (String.Empty)
        End If

        Dim equipmentBuilder As New Text.StringBuilder

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.StandardEquipment = True) Then
            equipmentBuilder.Append("S")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.GBASLandingSystem = True) Then
            equipmentBuilder.Append("A")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.LPV = True) Then
            equipmentBuilder.Append("B")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.LORAN = True) Then
            equipmentBuilder.Append("C")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.DME = True) Then
            equipmentBuilder.Append("D")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.ACARSEquipment.FMCWPRACARS = True) Then
            equipmentBuilder.Append("E1")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.ACARSEquipment.DFIS = True) Then
            equipmentBuilder.Append("E2")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.ACARSEquipment.PDC = True) Then
            equipmentBuilder.Append("E3")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.ADF = True) Then
            equipmentBuilder.Append("F")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.GNSS = True) Then
            equipmentBuilder.Append("G")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.HFRTF = True) Then
            equipmentBuilder.Append("H")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.INS = True) Then
            equipmentBuilder.Append("I")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.CPDLCEquipment.ATNVDLMode2 = True) Then
            equipmentBuilder.Append("J1")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.CPDLCEquipment.FANS1AHFDL = True) Then
            equipmentBuilder.Append("J2")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.CPDLCEquipment.FANS1AVDLModeA = True) Then
            equipmentBuilder.Append("J3")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.CPDLCEquipment.FANS1AVDLMode2 = True) Then
            equipmentBuilder.Append("J4")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.CPDLCEquipment.FANS1ASATCOMINMARSAT = True) Then
            equipmentBuilder.Append("J5")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.CPDLCEquipment.FANS1ASATCOMMTSAT = True) Then
            equipmentBuilder.Append("J6")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.CPDLCEquipment.FANS1ASATCOMIRDIUM = True) Then
            equipmentBuilder.Append("J7")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.MLS = True) Then
            equipmentBuilder.Append("K")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.RTFEquipment.RTFSATCOMINMARSAT = True) Then
            equipmentBuilder.Append("M1")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.RTFEquipment.RTFSATCOMMTSAT = True) Then
            equipmentBuilder.Append("M2")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.RTFEquipment.RTFSATCOMIRDIUM = True) Then
            equipmentBuilder.Append("M3")
        End If

        ' If ILS, VOR and VHF are all present, they are written together as "S" at this position.
        ' Otherwise each present one adds L, O or V.
        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.ILS = True) AndAlso
           (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.VOR = True) AndAlso
           (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.VHF = True) Then

            equipmentBuilder.Append("S")
        Else
            If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.ILS = True) Then
                equipmentBuilder.Append("L")
            End If

            If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.VOR = True) Then
                equipmentBuilder.Append("O")
            End If

            If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.VHF = True) Then
                equipmentBuilder.Append("V")
            End If
        End If


        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.PBN = True) Then
            equipmentBuilder.Append("R")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.TACAN = True) Then
            equipmentBuilder.Append("T")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.UHF = True) Then
            equipmentBuilder.Append("U")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.RVSM = True) Then
            equipmentBuilder.Append("W")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.MNPS = True) Then
            equipmentBuilder.Append("X")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.VHF833Spacing = True) Then
            equipmentBuilder.Append("Y")
        End If

        If (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.Other = True) Then
            equipmentBuilder.Append("Z")
        End If


        Return equipmentBuilder.ToString()
    End Function

    ''' <summary>
    ''' Light, heavy and super give L, H and S. Every other category, medium included, gives M, and
    ''' a missing aircraft gives "".
    ''' </summary>
    Private Function GetWTC(ByVal aircraft As EDTOAircraft) As String
        If (aircraft Is Nothing) Then
            Return (String.Empty)
        End If

        Select Case (aircraft.AircraftTypeSpecification.AircraftType.WakeTurbulenceCategory)
            Case EDTOAircraftWakeTurbulenceCategory.LIGHT
                Return ("L")

            Case EDTOAircraftWakeTurbulenceCategory.HEAVY
                Return ("H")

            Case EDTOAircraftWakeTurbulenceCategory.SUPER
                Return ("S")

            Case Else
                Return ("M")
        End Select
    End Function

    ''' <summary>
    ''' Item 18 fields are put in order by the service helper when its check fails. Their texts are
    ''' then joined with single blanks and the trailing blank is trimmed, so "PBN/B2" and "RMK/TEST"
    ''' give "PBN/B2 RMK/TEST".
    ''' </summary>
    Private Function GetOtherInfo(ByVal flightLog As EDTOFlightLog) As String
        If (flightLog Is Nothing) Then
            Return (String.Empty)
        End If

        Dim atcOtherItemFieldList As EDTOATCOtherItemFieldList = flightLog.FlightSpecification.ATCData.ATCOtherItemFieldList
        Dim helper = New SelnoTix.Foundation.ASWebServices.Helpers.FlightPlanValidationAndRouteAssistanceServiceReferenceHelper()

        If (helper.CheckItem18FieldOrder(atcOtherItemFieldList) = False) Then
            atcOtherItemFieldList = helper.ReorderItem18Fields(atcOtherItemFieldList)
        End If

        Dim item18Builder As New Text.StringBuilder

        For Each item18Field As EDTOATCOtherItemField In atcOtherItemFieldList.ATCOtherItemFields
            item18Builder.Append($"{item18Field.Text} ")
        Next

        Return (item18Builder.ToString().TrimEnd())
    End Function

    ''' <summary>
    ''' Defaults to "I" when the log, its specification or its ATC data is missing. Otherwise V, Y
    ''' and Z map to their letters and everything else to "I".
    ''' </summary>
    Private Function GetFlightRules(ByVal flightLog As EDTOFlightLog) As String
        Dim flightRuleKey As String = "I"

        If (flightLog Is Nothing) OrElse
           (flightLog.FlightSpecification Is Nothing) OrElse
           (flightLog.FlightSpecification.ATCData Is Nothing) Then

            Return (flightRuleKey)
        End If

        Select Case (flightLog.FlightSpecification.ATCData.FlightRules)
            Case EDTOATCFlightRules.V
                flightRuleKey = "V"

            Case EDTOATCFlightRules.Y
                flightRuleKey = "Y"

            Case EDTOATCFlightRules.Z
                flightRuleKey = "Z"

            Case Else
                flightRuleKey = "I"
        End Select

        Return (flightRuleKey)
    End Function

    ''' <summary>
    ''' Defaults to "G" when ATC data is missing. Military, scheduled, non-scheduled and special
    ''' flights give M, S, N and X; anything else gives "G".
    ''' </summary>
    Private Function GetTypeOfFlight(ByVal flightLog As EDTOFlightLog) As String
        Dim typeOfFlightKey As String = "G"

        If (flightLog Is Nothing) OrElse
           (flightLog.FlightSpecification Is Nothing) OrElse
           (flightLog.FlightSpecification.ATCData Is Nothing) Then

            Return (typeOfFlightKey)
        End If

        Select Case (flightLog.FlightSpecification.ATCData.ATCFlightType)
            Case EDTOATCFlightType.MILITARY
                typeOfFlightKey = "M"

            Case EDTOATCFlightType.SCHEDULED
                typeOfFlightKey = "S"

            Case EDTOATCFlightType.NONSCHEDULED
                typeOfFlightKey = "N"

            Case EDTOATCFlightType.SPECIALFLIGHT
                typeOfFlightKey = "X"

            Case Else
                typeOfFlightKey = "G"
        End Select

        Return (typeOfFlightKey)
    End Function

    ''' <summary>
    ''' Converts the actual time to whole minutes and writes it as HHMM. Minutes are rounded and
    ''' hours multiplied by 60, so 45 gives "0045", 95 gives "0135" and 130.4 minutes gives "0210".
    ''' An unknown unit leaves 0, giving "0000". "D2" is a minimum width, so 100 hours or more gives
    ''' more than four digits.
    ''' </summary>
    Public Shared Function GetEET(ByVal actualTime As EDTOTime) As String
        Dim eet As Integer

        If (actualTime.Unit = TimeUnit.Minute) Then
            eet = CInt(Math.Round(actualTime.Value, 0))
        End If

        If (actualTime.Unit = TimeUnit.Hour) Then
            eet = CInt(Math.Round(actualTime.Value * 60, 0))
        End If

        If (actualTime.Unit = TimeUnit.DecimalHour) Then
            eet = CInt(Math.Round(actualTime.Value / 60, 0))
        End If

        If (eet < 60) Then
            Return (eet.ToString("D4"))
        End If

        Dim hours As Integer = CInt(Math.Floor(eet / 60))
        eet = eet - (hours * 60)

        Return (hours.ToString("D2") & eet.ToString("D2"))
    End Function

    ''' <summary>
    ''' Divides distance by speed, takes whole hours, and converts the fraction to minutes rounded
    ''' half to even. For example, 550 at 400 gives 1.375, so 1 h and 22.5 min, which rounds to 22.
    ''' A speed of 0 gives an infinite quotient, CInt throws, the empty catch swallows it, and a
    ''' zero TimeSpan is returned.
    ''' </summary>
    Public Function GetEET(ByVal Distance As Double, ByVal Speed As Integer) As TimeSpan
        'calculate the eet
        Dim EETHours As Integer
        Dim EETMinutes As Integer

        Dim EET As New TimeSpan(0)
        Try
            EETHours = CInt(Math.Truncate(Distance / Speed))
            EETMinutes = ((Distance / Speed) - EETHours) * 60

            ' Rounding can produce 60 minutes, for example 1.9999 h; this carries it into the
            ' hours.
            If EETMinutes >= 60 Then
                EETMinutes -= 60
                EETHours += 1
            End If

            EET = New TimeSpan(EETHours, EETMinutes, 0)

        Catch
        End Try

        Return EET
    End Function

    ''' <summary>
    ''' Reuses the first open WebTestRoute if there is one, otherwise creates a window. With
    ''' WaitForResult, a new window auto-tests modally and the text of its response box is returned
    ''' after it closes. Every other path returns "".
    ''' </summary>
    Private Function TestRoute(ByVal User As ASInterfaces.UserInterfaces.IUser,
                               ByVal ATCFPL As String,
                               ByVal WaitForResult As Boolean,
                               ByVal KeepOpenIfValidationFails As Boolean) As String
        Dim t As WebTestRoute
        Dim strRet As String = ""
        Try
            ' Scans all open forms; the first WebTestRoute found is reused.
            For Each x As Form In Application.OpenForms
                If TypeOf x Is WebTestRoute Then
                    t = x
                    Exit For
                End If
            Next

            If t Is Nothing Then
                t = New WebTestRoute
                t.SetNAVCycle(NavDataSet)
                t.CurrentUser = User

                ' The relay handler is attached only when a new window is created here.
                AddHandler WebTestRoute.ShowViaNotViaForm, AddressOf DoShowViaNotViaForm

                WebTestRoute.TestFPL = ATCFPL

                If WaitForResult Then
                    t.AutoTest = True
                    t.KeepOpenIfValidationFails = KeepOpenIfValidationFails
                    t.ShowDialog()

                    strRet = t.txtResponse.Text
                Else
                    t.Show()
                End If
            Else
                ' A busy window keeps its current test; the new plan is not applied and "" is
                ' returned.
                If t.TestInprogress Then
                    MsgBox("Test already in progress. You must wait until the test has completed until you start the next test")
                Else
                    ' The shared plan is replaced first, then the open window is re-initialised
                    ' and brought to the front.
                    WebTestRoute.TestFPL = ATCFPL
                    t.Initialize()
                    t.Focus()
                End If
            End If

        Catch ex As Threading.ThreadAbortException

        Catch ex As Exception
            Call ErrorHandler.ErrorHandler.CatchError(ex.ToString)
        End Try

        Return strRet
    End Function

    ''' <summary>
    ''' Converts knots to km/h by 1.852 and rounds, so 450 gives 833. On an exception it is reported
    ''' and the function falls out with the Integer default 0.
    ''' </summary>
    Private Function GetSpeedKmt(ByVal Speed As Integer) As Integer
        Try
            Return CInt(Math.Round(1.852 * Speed, 0))

        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Function

    ''' <summary>
    ''' Decodes the route into legs through the legacy validator and walks the leg points in order.
    ''' For each point it looks for a cruise table whose point list contains "/POINT/" and returns
    ''' the first table name found. If there are no legs, or no point is in any table, it returns
    ''' "". Exceptions are reported and "" is returned.
    ''' </summary>
    Private Function GetInitialCruiseTable(ByVal user As ASInterfaces.UserInterfaces.IUser,
                                           ByVal departureAirport As SelnoTix.Legacy.NavItems.clsAPT,
                                           ByVal destinationAirport As SelnoTix.Legacy.NavItems.clsAPT,
                                           ByVal atcRoute As String,
                                           ByVal flightLevel As Integer) As String
        Dim tmpRouteListItem As New PPSData.ClsRouteListItem("", 0, departureAirport.Id, destinationAirport.Id, atcRoute, user.CurrentAccount.Name, flightLevel.ToString(), "", "", "")
        Dim legacyRouteValidator As New LegacyRouteValidator(user, tmpRouteListItem, NavDataSet)
        Dim routeLegs As System.Data.DataSet = legacyRouteValidator.GetRouteFromATCRoute(departureAirport, destinationAirport, atcRoute, flightLevel, flightLevel)

        Dim InitialCT As String = ""
        Dim strPoint As String
        Try
            If (routeLegs IsNot Nothing) Then
                For cnt = 0 To routeLegs.Tables(0).Rows.Count - 1
                    ' Column 1 of the first table holds the leg's point name.
                    strPoint = routeLegs.Tables(0).Rows(cnt).Item(1)

                    ' Points starting with "STAY", in any case, are not looked up.
                    If Not strPoint.ToUpper.StartsWith("STAY") Then
                        ' Tables are tried in key enumeration order; the first one listing the
                        ' point wins.
                        For Each strCT In PPSData.FastroutingData.RouteData.CruiseTableList.Keys
                            If PPSData.FastroutingData.RouteData.CruiseTableList.Item(strCT).IndexOf("/" & strPoint & "/") >= 0 Then
                                InitialCT = strCT
                                Exit For
                            End If
                        Next
                    End If

                    If InitialCT <> "" Then Exit For
                Next
            End If

            Return (InitialCT)

        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
            Return (String.Empty)
        End Try
    End Function

    ''' <summary>
    ''' Reads the level after the first speed group found, trying "/N" first, then "/M", then "/K".
    ''' "ABC/N0450F350" gives "F350" and so 350. "ABC/K0833S1100" gives "S1100", whose 1100 metres
    ''' are converted by the parsing helper. Any other group, such as VFR, returns 0. A short or
    ''' non-numeric string throws, is reported, and also returns 0.
    ''' </summary>
    Private Function GetFLFromRoute(ByVal ATCRoute As String) As Integer
        Try
            Dim SpeedLevelString As String

            If ATCRoute.IndexOf("/N") >= 0 Then
                SpeedLevelString = ATCRoute.Substring(ATCRoute.IndexOf("/N") + 6, 4)
                If SpeedLevelString.StartsWith("F") Then
                    Return CInt(SpeedLevelString.Substring(1))
                End If

            ElseIf ATCRoute.IndexOf("/M") >= 0 Then
                SpeedLevelString = ATCRoute.Substring(ATCRoute.IndexOf("/M") + 6, 4)
                If SpeedLevelString.StartsWith("F") Then
                    Return CInt(SpeedLevelString.Substring(1))
                End If

            ElseIf ATCRoute.IndexOf("/K") >= 0 Then
                SpeedLevelString = ATCRoute.Substring(ATCRoute.IndexOf("/K") + 6, 5)
                If SpeedLevelString.StartsWith("S") Then
                    Dim altitudeMeters As Integer = CInt(SpeedLevelString.Substring(1))
                    Return SelnoTix.Business.Logic.Aviation.Route.Parsing.GetFlightlevelFromAltitudeMeter(altitudeMeters)
                End If
            End If

        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Function

    ''' <summary>
    ''' Reads entries 1 to 10 of the aircraft's level list and stops at the first zero after entry
    ''' 1. It returns the last entry read before that stop, so 290, 330, 370, 0 gives 370. An empty
    ''' list returns 0. On an exception it is reported and the last value assigned so far is
    ''' returned.
    ''' </summary>
    Private Function GetFLFromAircraft(ByVal Aircraft As PPSData.clsAcftData) As Integer
        Try
            If Aircraft.GetFlList.Count > 0 Then
                Dim FL As Integer

                For cnt = 1 To 10
                    FL = Aircraft.GetFlList.Item(cnt)

                    If cnt > 1 AndAlso Aircraft.GetFlList.Item(cnt) = 0 Then Exit For

                    GetFLFromAircraft = FL
                Next
            End If
        Catch ex As Exception
            Call ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Function

    ''' <summary>
    ''' Relays the window's request as this instance's ShowViaNotViaForm event; a handler failure is
    ''' reported and not propagated.
    ''' </summary>
    Private Sub DoShowViaNotViaForm(ByVal Type As String, ByVal Points As List(Of String))
        Try
            RaiseEvent ShowViaNotViaForm(Type, Points)

        Catch ex As Exception
            Call ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the departure and destination airport properties with fresh lookups. Alternates are
    ''' looked up only for non-empty codes.
    ''' </summary>
    Private Sub LoadAPTs(ByVal user As ASInterfaces.UserInterfaces.IUser, ByVal strAdep As String, ByVal strDest As String, ByVal strAlt1 As String, ByVal strAlt2 As String)
        DepartureAirport = LoadSingleAPT(user, strAdep)
        DestinationAirport = LoadSingleAPT(user, strDest)

        If strAlt1 <> "" Then Alternate1Airport = LoadSingleAPT(user, strAlt1)
        If strAlt2 <> "" Then Alternate2Airport = LoadSingleAPT(user, strAlt2)
    End Sub

    ''' <summary>
    ''' The user's airport file is checked first. Only if the code is not there is the navigation
    ''' database queried with the "/ICAO/" list form, and the first hit is returned. A user entry
    ''' that is not an airport gives Nothing without a database lookup. Exceptions are wrapped with
    ''' a fixed message, keeping the original as the inner exception.
    ''' </summary>
    Private Function LoadSingleAPT(ByVal User As ASInterfaces.UserInterfaces.IUser, ByVal Icao As String) As SelnoTix.Legacy.NavItems.clsAPT
        Try
            Dim LCHK As SelnoTix.Legacy.MapItems.clsMapItem = GetUserApt(User, Icao)
            If LCHK Is Nothing Then
                Dim preFix As String = "/" & Icao & "/"
                Dim LCHKList As List(Of SelnoTix.Legacy.NavItems.clsAPT) = LoadAPTFromSQL(preFix)
                If LCHKList.Count > 0 Then Return LCHKList(0)
            End If

            If Not LCHK Is Nothing AndAlso Not LCHK.Item Is Nothing AndAlso TypeOf LCHK.Item Is SelnoTix.Legacy.NavItems.clsAPT Then
                Return LCHK.Item
            End If

        Catch ex As Exception
            Throw New Exception("PPSData - clsSQLData", ex)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Compares Ids without regard to case and returns the first match. The file is loaded on first
    ''' use.
    ''' </summary>
    Private Function GetUserApt(ByVal User As ASInterfaces.UserInterfaces.IUser, ByVal Icao As String) As SelnoTix.Legacy.MapItems.clsMapItem
        Try
            If UserAptList.Count = 0 Then UserAptList = LoadUserApts(User)

            For Each ua In UserAptList
                If ua.Id.ToUpper = Icao.ToUpper Then
                    Return ua
                End If
            Next

        Catch ex As Exception
            Throw New Exception("PPSData - clsSQLData", ex)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Loads the user's airport file only while the cache is empty. A load that returns Nothing or
    ''' an empty list leaves the cache empty, so the next lookup tries again.
    ''' </summary>
    Private Function LoadUserApts(ByVal User As ASInterfaces.UserInterfaces.IUser) As List(Of SelnoTix.Legacy.MapItems.clsMapItem)
        Try
            Dim UAF As New PPSData.clsUserAptFile(User)

            If UserAptList.Count = 0 Then
                Dim l As List(Of SelnoTix.Legacy.MapItems.clsMapItem) = UAF.Load
                If Not l Is Nothing AndAlso l.Count > 0 Then UserAptList = l
            End If

        Catch ex As Exception
            Throw New Exception("PPSData - clsSQLData", ex)
        End Try

        Return UserAptList
    End Function

    ''' <summary>
    ''' Passes the slash-delimited id list to the navigation helper for this data set. Errors are
    ''' wrapped with a fixed message, keeping the original as the inner exception.
    ''' </summary>
    Private Function LoadAPTFromSQL(ByVal IdList As String) As List(Of SelnoTix.Legacy.NavItems.clsAPT)
        Try
            Return NavigationDataHelper.Instance(Me.NavDataSet).LoadAPTFromNAV2(IdList)

        Catch ex As Exception
            Throw New Exception("Map - clsMAP", ex)
        End Try
    End Function

End Class
