' Stand-in for the outside performance engine (AdEagleInterop: AdTLCalc, clsMultiRunways, clsOptionCodes;
' AdEaglERInterop: AdErCalc), a COM engine that is not to be had. A plain stand-in that lets ValneMex (085)
' run: it keeps what it is given, and its calculations take the structural limits that the request
' gives, else those of the aircraft type in its data (aircraft.txt), as the limiting weights (limit
' code "S"), ranked in the order the runways were added; each result gets a solution number of its own.
Namespace AdEagleInterop
    ''' <summary>Takeoff and landing engine: inputs and results for the origin and each alternate.</summary>
    Public Class AdTLCalc
        Public Property AircraftData As String = String.Empty
        Public Property AircraftDataAlt1 As String = String.Empty
        Public Property AircraftDataAlt2 As String = String.Empty
        Public Property AircraftDataRefileAlt1 As String = String.Empty
        Public Property AircraftDataRefileAlt2 As String = String.Empty
        Public Property AircraftDataRefileDest As String = String.Empty
        Public Property AircraftDataToAlt As String = String.Empty
        Public Property AircraftID As String = String.Empty
        Public Property AircraftType As String = String.Empty
        Public Property AirportData As String = String.Empty
        Public Property AirportDataAlt1 As String = String.Empty
        Public Property AirportDataAlt2 As String = String.Empty
        Public Property AirportDataRefileAlt1 As String = String.Empty
        Public Property AirportDataRefileAlt2 As String = String.Empty
        Public Property AirportDataRefileDest As String = String.Empty
        Public Property AirportDataToAlt As String = String.Empty
        Public Property ApCodeAlt1 As String = String.Empty
        Public Property ApCodeAlt2 As String = String.Empty
        Public Property ApCodeDest As String = String.Empty
        Public Property ApCodeEnrtAlt As String = String.Empty
        Public Property ApCodeOrigin As String = String.Empty
        Public Property ApCodeRefileAlt1 As String = String.Empty
        Public Property ApCodeRefileAlt2 As String = String.Empty
        Public Property ApCodeRefileDest As String = String.Empty
        Public Property ApCodeToAlt As String = String.Empty
        Public Property CrossWindComp As Single
        Public Property CrossWindCompAlt1 As Single
        Public Property CrossWindCompAlt2 As Single
        Public Property CrossWindCompRefileAlt1 As Single
        Public Property CrossWindCompRefileAlt2 As Single
        Public Property CrossWindCompRefileDest As Single
        Public Property CrossWindCompToAlt As Single
        Public Property EngineType As String = String.Empty
        Public Property ErrorMessage As String = String.Empty
        Public Property Flap As Single
        Public Property FlapAlt1 As Single
        Public Property FlapAlt2 As Single
        Public Property FlapRefileAlt1 As Single
        Public Property FlapRefileAlt2 As Single
        Public Property FlapRefileDest As Single
        Public Property FlapToAlt As Single
        Public Property GustCrossWindComp As Single
        Public Property GustCrossWindCompAlt1 As Single
        Public Property GustCrossWindCompAlt2 As Single
        Public Property GustCrossWindCompRefileAlt1 As Single
        Public Property GustCrossWindCompRefileAlt2 As Single
        Public Property GustCrossWindCompRefileDest As Single
        Public Property GustCrossWindCompToAlt As Single
        Public Property GustWindComp As Single
        Public Property GustWindCompAlt1 As Single
        Public Property GustWindCompAlt2 As Single
        Public Property GustWindCompRefileAlt1 As Single
        Public Property GustWindCompRefileAlt2 As Single
        Public Property GustWindCompRefileDest As Single
        Public Property GustWindCompToAlt As Single
        Public Property InfoMessage As String = String.Empty
        Public Property LandDistAlt1Factored As Single
        Public Property LandDistAlt1FactoredDispatch As Single
        Public Property LandDistAlt1FactoredInflight As Single
        Public Property LandDistAlt1UnFactoredDispatch As Single
        Public Property LandDistAlt1UnFactoredInflight As Single
        Public Property LandDistAlt1Unfactored As Single
        Public Property LandDistAlt2Factored As Single
        Public Property LandDistAlt2FactoredDispatch As Single
        Public Property LandDistAlt2FactoredInflight As Single
        Public Property LandDistAlt2UnFactoredDispatch As Single
        Public Property LandDistAlt2UnFactoredInflight As Single
        Public Property LandDistAlt2Unfactored As Single
        Public Property LandDistFactored As Single
        Public Property LandDistFactoredDispatch As Single
        Public Property LandDistFactoredInflight As Single
        Public Property LandDistRefileAlt1Factored As Single
        Public Property LandDistRefileAlt1FactoredDispatch As Single
        Public Property LandDistRefileAlt1FactoredInflight As Single
        Public Property LandDistRefileAlt1UnFactoredDispatch As Single
        Public Property LandDistRefileAlt1UnFactoredInflight As Single
        Public Property LandDistRefileAlt1Unfactored As Single
        Public Property LandDistRefileAlt2Factored As Single
        Public Property LandDistRefileAlt2FactoredDispatch As Single
        Public Property LandDistRefileAlt2FactoredInflight As Single
        Public Property LandDistRefileAlt2UnFactoredDispatch As Single
        Public Property LandDistRefileAlt2UnFactoredInflight As Single
        Public Property LandDistRefileAlt2Unfactored As Single
        Public Property LandDistRefileDestFactored As Single
        Public Property LandDistRefileDestFactoredDispatch As Single
        Public Property LandDistRefileDestFactoredInflight As Single
        Public Property LandDistRefileDestUnFactoredDispatch As Single
        Public Property LandDistRefileDestUnFactoredInflight As Single
        Public Property LandDistRefileDestUnfactored As Single
        Public Property LandDistToAltFactored As Single
        Public Property LandDistToAltFactoredDispatch As Single
        Public Property LandDistToAltFactoredInflight As Single
        Public Property LandDistToAltUnFactoredDispatch As Single
        Public Property LandDistToAltUnFactoredInflight As Single
        Public Property LandDistToAltUnfactored As Single
        Public Property LandDistUnFactoredDispatch As Single
        Public Property LandDistUnFactoredInflight As Single
        Public Property LandDistUnfactored As Single
        Public Property Lengths As Collection = New Collection
        Public Property LimitCode As String = String.Empty
        Public Property LimitCodeAlt1 As String = String.Empty
        Public Property LimitCodeAlt2 As String = String.Empty
        Public Property LimitCodeRefileAlt1 As String = String.Empty
        Public Property LimitCodeRefileAlt2 As String = String.Empty
        Public Property LimitCodeRefileDest As String = String.Empty
        Public Property LimitCodeToAlt As String = String.Empty
        Public Property LimitText As String = String.Empty
        Public Property LimitTextAlt1 As String = String.Empty
        Public Property LimitTextAlt2 As String = String.Empty
        Public Property LimitTextRefileAlt1 As String = String.Empty
        Public Property LimitTextRefileAlt2 As String = String.Empty
        Public Property LimitTextRefileDest As String = String.Empty
        Public Property LimitTextToAlt As String = String.Empty
        Public Property MELCDLs As Collection = New Collection
        Public Property MQTW As String = String.Empty
        Public Property MQTWAlt1 As String = String.Empty
        Public Property MQTWAlt2 As String = String.Empty
        Public Property MQTWRefileAlt1 As String = String.Empty
        Public Property MQTWRefileAlt2 As String = String.Empty
        Public Property MQTWRefileDest As String = String.Empty
        Public Property MQTWToAlt As String = String.Empty
        Public Property MRLWAlt1 As Single
        Public Property MRLWAlt1Dispatch As Single
        Public Property MRLWAlt1Inflight As Single
        Public Property MRLWAlt2 As Single
        Public Property MRLWAlt2Dispatch As Single
        Public Property MRLWAlt2Inflight As Single
        Public Property MRLWDispatch As Single
        Public Property MRLWInflight As Single
        Public Property MRLWRefileAlt1 As Single
        Public Property MRLWRefileAlt1Dispatch As Single
        Public Property MRLWRefileAlt1Inflight As Single
        Public Property MRLWRefileAlt2 As Single
        Public Property MRLWRefileAlt2Dispatch As Single
        Public Property MRLWRefileAlt2Inflight As Single
        Public Property MRLWRefileDest As Single
        Public Property MRLWRefileDestDispatch As Single
        Public Property MRLWRefileDestInflight As Single
        Public Property MRLWToAlt As Single
        Public Property MRLWToAltDispatch As Single
        Public Property MRLWToAltInflight As Single
        Public Property MRTW As Single
        Public Property Metars As Collection = New Collection
        Public Property MetarsAlt1 As Collection = New Collection
        Public Property MetarsAlt2 As Collection = New Collection
        Public Property MetarsRefileAlt1 As Collection = New Collection
        Public Property MetarsRefileAlt2 As Collection = New Collection
        Public Property MetarsRefileDest As Collection = New Collection
        Public Property MetarsToAlt As Collection = New Collection
        Public Property Mrlw As Single
        Public Property MrlwLimitCodeAlt1Dispatch As String = String.Empty
        Public Property MrlwLimitCodeAlt1Inflight As String = String.Empty
        Public Property MrlwLimitCodeAlt2Dispatch As String = String.Empty
        Public Property MrlwLimitCodeAlt2Inflight As String = String.Empty
        Public Property MrlwLimitCodeDispatch As String = String.Empty
        Public Property MrlwLimitCodeInflight As String = String.Empty
        Public Property MrlwLimitCodeRefileAlt1Dispatch As String = String.Empty
        Public Property MrlwLimitCodeRefileAlt1Inflight As String = String.Empty
        Public Property MrlwLimitCodeRefileAlt2Dispatch As String = String.Empty
        Public Property MrlwLimitCodeRefileAlt2Inflight As String = String.Empty
        Public Property MrlwLimitCodeRefileDestDispatch As String = String.Empty
        Public Property MrlwLimitCodeRefileDestInflight As String = String.Empty
        Public Property MrlwLimitCodeToAltDispatch As String = String.Empty
        Public Property MrlwLimitCodeToAltInflight As String = String.Empty
        Public Property MrlwLimitTextAlt1Dispatch As String = String.Empty
        Public Property MrlwLimitTextAlt1Inflight As String = String.Empty
        Public Property MrlwLimitTextAlt2Dispatch As String = String.Empty
        Public Property MrlwLimitTextAlt2Inflight As String = String.Empty
        Public Property MrlwLimitTextDispatch As String = String.Empty
        Public Property MrlwLimitTextInflight As String = String.Empty
        Public Property MrlwLimitTextRefileAlt1Dispatch As String = String.Empty
        Public Property MrlwLimitTextRefileAlt1Inflight As String = String.Empty
        Public Property MrlwLimitTextRefileAlt2Dispatch As String = String.Empty
        Public Property MrlwLimitTextRefileAlt2Inflight As String = String.Empty
        Public Property MrlwLimitTextRefileDestDispatch As String = String.Empty
        Public Property MrlwLimitTextRefileDestInflight As String = String.Empty
        Public Property MrlwLimitTextToAltDispatch As String = String.Empty
        Public Property MrlwLimitTextToAltInflight As String = String.Empty
        Public Property MultiRwyMode As Integer
        Public Property MultiRwyModeAlt1 As Integer
        Public Property MultiRwyModeAlt2 As Integer
        Public Property MultiRwyModeRefileAlt1 As Integer
        Public Property MultiRwyModeRefileAlt2 As Integer
        Public Property MultiRwyModeRefileDest As Integer
        Public Property MultiRwyModeToAlt As Integer
        Public Property MultiRwys As clsMultiRunways = New clsMultiRunways
        Public Property MultiRwysAlt1 As clsMultiRunways = New clsMultiRunways
        Public Property MultiRwysAlt2 As clsMultiRunways = New clsMultiRunways
        Public Property MultiRwysRefileAlt1 As clsMultiRunways = New clsMultiRunways
        Public Property MultiRwysRefileAlt2 As clsMultiRunways = New clsMultiRunways
        Public Property MultiRwysRefileDest As clsMultiRunways = New clsMultiRunways
        Public Property MultiRwysToAlt As clsMultiRunways = New clsMultiRunways
        Public Property OAT As Single
        Public Property OATAlt1 As Single
        Public Property OATAlt2 As Single
        Public Property OATRefileAlt1 As Single
        Public Property OATRefileAlt2 As Single
        Public Property OATRefileDest As Single
        Public Property OATToAlt As Single
        Public Property OptionCodes As clsOptionCodes = New clsOptionCodes
        Public Property OptionCodesAlt1 As clsOptionCodes = New clsOptionCodes
        Public Property OptionCodesAlt2 As clsOptionCodes = New clsOptionCodes
        Public Property OptionCodesRefileAlt1 As clsOptionCodes = New clsOptionCodes
        Public Property OptionCodesRefileAlt2 As clsOptionCodes = New clsOptionCodes
        Public Property OptionCodesRefileDest As clsOptionCodes = New clsOptionCodes
        Public Property OptionCodesToAlt As clsOptionCodes = New clsOptionCodes
        Public Property PLDWEnrouteAlt As String = String.Empty
        Public Property PrevMELCDL As String = String.Empty
        Public Property QNH As Single
        Public Property QNHAlt1 As Single
        Public Property QNHAlt2 As Single
        Public Property QNHRefileAlt1 As Single
        Public Property QNHRefileAlt2 As Single
        Public Property QNHRefileDest As Single
        Public Property QNHToAlt As Single
        Public Property Runway As String = String.Empty
        Public Property RunwayAlt1 As String = String.Empty
        Public Property RunwayAlt2 As String = String.Empty
        Public Property RunwayData As String = String.Empty
        Public Property RunwayDataAlt1 As String = String.Empty
        Public Property RunwayDataAlt2 As String = String.Empty
        Public Property RunwayDataRefileAlt1 As String = String.Empty
        Public Property RunwayDataRefileAlt2 As String = String.Empty
        Public Property RunwayDataRefileDest As String = String.Empty
        Public Property RunwayDataToAlt As String = String.Empty
        Public Property RunwayRefileAlt1 As String = String.Empty
        Public Property RunwayRefileAlt2 As String = String.Empty
        Public Property RunwayRefileDest As String = String.Empty
        Public Property RunwayToAlt As String = String.Empty
        Public Property Runways As Collection = New Collection
        Public Property SkipLoadingPrevParms As Boolean
        Public Property SolutionID As String = String.Empty
        Public Property SwitchMessages As Collection = New Collection
        Public Property SwitchMessagesAlt1 As Collection = New Collection
        Public Property SwitchMessagesAlt2 As Collection = New Collection
        Public Property SwitchMessagesRefileAlt1 As Collection = New Collection
        Public Property SwitchMessagesRefileAlt2 As Collection = New Collection
        Public Property SwitchMessagesRefileDest As Collection = New Collection
        Public Property SwitchMessagesToAlt As Collection = New Collection
        Public Property System As String = String.Empty
        Public Property TorL As String = String.Empty
        Public Property Username As String = String.Empty
        Public Property WindComp As Single
        Public Property WindDirUnitAlt1 As Integer
        Public Property WindDirUnitAlt2 As Integer
        Public Property WindDirUnitRefileAlt1 As Integer
        Public Property WindDirUnitRefileAlt2 As Integer
        Public Property WindDirUnitRefileDest As Integer
        Public Property WindDirUnitToAlt As Integer
        Public Property WindGustSet As Single
        Public Property WindGustSetAlt1 As Single
        Public Property WindGustSetAlt2 As Single
        Public Property WindGustSetRefileAlt1 As Single
        Public Property WindGustSetRefileAlt2 As Single
        Public Property WindGustSetRefileDest As Single
        Public Property WindGustSetToAlt As Single
        Public Property atcCode As String = String.Empty
        Public Property solutionIDAlt1 As String = String.Empty
        Public Property solutionIDAlt2 As String = String.Empty
        Public Property solutionIDRefileAlt1 As String = String.Empty
        Public Property solutionIDRefileAlt2 As String = String.Empty
        Public Property solutionIDRefileDest As String = String.Empty
        Public Property solutionIDToAlt As String = String.Empty
        Public Property windCompAlt1 As Single
        Public Property windCompAlt2 As Single
        Public Property windCompRefileAlt1 As Single
        Public Property windCompRefileAlt2 As Single
        Public Property windCompRefileDest As Single
        Public Property windCompToAlt As Single
        Public Property windDir As Single
        Public Property windDirAlt1 As Single
        Public Property windDirAlt2 As Single
        Public Property windDirRefileAlt1 As Single
        Public Property windDirRefileAlt2 As Single
        Public Property windDirRefileDest As Single
        Public Property windDirToAlt As Single
        Public Property windDirUnit As Integer
        Public Property windSpeed As Single
        Public Property windSpeedAlt1 As Single
        Public Property windSpeedAlt2 As Single
        Public Property windSpeedRefileAlt1 As Single
        Public Property windSpeedRefileAlt2 As Single
        Public Property windSpeedRefileDest As Single
        Public Property windSpeedToAlt As Single
        Public Property CostIndex As Integer
        Public Property CruiseAltInitial As Integer
        Public Property CruiseIsaDevInitial As Integer
        Public Property CruiseWindDirInitial As Integer
        Public Property CruiseWindSpeedInitial As Integer
        Public Property EDD As String = String.Empty
        Public Property ETD As Integer
        Public Property EnrouteFuel As Single
        Public Property EnrouteSolutionIDDest As String = String.Empty
        Public Property EnrouteSolutionIDDestAlt1 As String = String.Empty
        Public Property EnrouteSolutionIDDestAlt2 As String = String.Empty
        Public Property EnrouteSolutionIDRefileAlt1 As String = String.Empty
        Public Property EnrouteSolutionIDRefileAlt2 As String = String.Empty
        Public Property EnrouteSolutionIDRefileDest As String = String.Empty
        Public Property EnrouteSolutionIDTakeAlt As String = String.Empty
        Public Property FlightNum As String = String.Empty
        Public Property FuelBias As Single
        Public Property IsUnattended As Boolean
        Public Property MFPTOW As Single
        Public Property MTOW As Single
        Public Property MaxTotalFuel As Single
        Public Property MfptowLimitCode As String = String.Empty
        Public Property MinTotalFuel As Single
        Public Property OATForecast As Single
        Public Property OATSet As Single
        Public Property OEW As Single
        Public Property OewArm As Single
        Public Property PLDW As Single
        Public Property PLDWAlt1 As Single
        Public Property PLDWAlt2 As Single
        Public Property PLDWRefileAlt1 As Single
        Public Property PLDWRefileAlt2 As Single
        Public Property PLDWRefileDest As Single
        Public Property PLDWTakeAlt As Single
        Public Property PTOW As Single
        Public Property QNHSet As Single
        Public Property ReleaseID As String = String.Empty
        Public Property ReportOutPath As String = String.Empty
        Public Property RequestID As String = String.Empty
        Public Property ReserveFuel As Single
        Public Property SDD As String = String.Empty
        Public Property SMLDW As Single
        Public Property STD As String = String.Empty
        Public Property SeqParmsLandDest As Integer
        Public Property SeqParmsLandDestAlt1 As Integer
        Public Property SeqParmsLandDestAlt2 As Integer
        Public Property SeqParmsLandRefileAlt1 As Integer
        Public Property SeqParmsLandRefileAlt2 As Integer
        Public Property SeqParmsLandRefileDest As Integer
        Public Property SeqParmsLandTakeAlt As Integer
        Public Property SeqParmsTakeoff As Integer
        Public Property TaxiFuel As Single
        Public Property UserWeight As Single
        Public Property Version As String = String.Empty
        Public Property WindDirSet As Integer
        Public Property WindSpeedSet As Integer

        Public Function AddMultiRwy(id As String, offsetBrakeRelease As Single, offsetLiftoff As Single, isSelected As Boolean) As Boolean
            Return MultiRwys.Add(id, offsetBrakeRelease, offsetLiftoff, isSelected)
        End Function
        Public Function AddMultiRwyToAlt(id As String, offsetBrakeRelease As Single, offsetLiftoff As Single, isSelected As Boolean) As Boolean
            Return MultiRwysToAlt.Add(id, offsetBrakeRelease, offsetLiftoff, isSelected)
        End Function
        Public Function AddMultiRwyAlt1(id As String, offsetBrakeRelease As Single, offsetLiftoff As Single, isSelected As Boolean) As Boolean
            Return MultiRwysAlt1.Add(id, offsetBrakeRelease, offsetLiftoff, isSelected)
        End Function
        Public Function AddMultiRwyAlt2(id As String, offsetBrakeRelease As Single, offsetLiftoff As Single, isSelected As Boolean) As Boolean
            Return MultiRwysAlt2.Add(id, offsetBrakeRelease, offsetLiftoff, isSelected)
        End Function
        Public Function AddMultiRwyRefileDest(id As String, offsetBrakeRelease As Single, offsetLiftoff As Single, isSelected As Boolean) As Boolean
            Return MultiRwysRefileDest.Add(id, offsetBrakeRelease, offsetLiftoff, isSelected)
        End Function
        Public Function AddMultiRwyRefileAlt1(id As String, offsetBrakeRelease As Single, offsetLiftoff As Single, isSelected As Boolean) As Boolean
            Return MultiRwysRefileAlt1.Add(id, offsetBrakeRelease, offsetLiftoff, isSelected)
        End Function
        Public Function AddMultiRwyRefileAlt2(id As String, offsetBrakeRelease As Single, offsetLiftoff As Single, isSelected As Boolean) As Boolean
            Return MultiRwysRefileAlt2.Add(id, offsetBrakeRelease, offsetLiftoff, isSelected)
        End Function

        ''' <summary>Forgets the alternates' airports and runways.</summary>
        Public Sub ClearAltEntries()
            ApCodeToAlt = String.Empty : ApCodeAlt1 = String.Empty : ApCodeAlt2 = String.Empty
            ApCodeRefileDest = String.Empty : ApCodeRefileAlt1 = String.Empty : ApCodeRefileAlt2 = String.Empty
            For Each rwys As clsMultiRunways In {MultiRwysToAlt, MultiRwysAlt1, MultiRwysAlt2, MultiRwysRefileDest, MultiRwysRefileAlt1, MultiRwysRefileAlt2}
                rwys.Clear()
            Next
        End Sub

        ''' <summary>
        ''' Takeoff weight: 0 when done, 2 when the origin or a weight is missing (the codes of the
        ''' caller's ErrCodes). MRTW is the structural MTOW, else the planned weight UserWeight, else
        ''' the type's MTOW; each added runway gets it, ranked in the order added. The wind of the
        ''' calculation is the wind set.
        ''' </summary>
        Public Function CalcTakeoffWeight(mode As Integer) As Integer
            ErrorMessage = String.Empty
            Dim limit As Single = If(MTOW > 0, MTOW, If(UserWeight > 0, UserWeight, TypeLimit(AircraftType, 1)))
            If ApCodeOrigin.Trim = String.Empty OrElse limit <= 0 Then
                ErrorMessage = "Origin airport or takeoff weight missing."
                Return 2
            End If
            MRTW = limit
            windDir = WindDirSet : windSpeed = WindSpeedSet
            LimitCode = "S" : LimitText = "Structural"
            SolutionID = NextSolution()
            For i As Integer = 1 To MultiRwys.Count
                Dim r As clsMultiRunway = MultiRwys.item(CShort(i))
                r.MRTLW = limit : r.LimitCode = "S" : r.LimitText = "Structural" : r.Ranking = i
                r.SolutionID = NextSolution()
            Next
            Return 0
        End Function

        ''' <summary>
        ''' Landing weight: 0 when done, 2 when the destination or a weight is missing. MRLW is the
        ''' structural SMLDW, else the planned landing weight PLDW, else the type's MLW.
        ''' </summary>
        Public Function CalcLandingWeight(mode As Integer) As Integer
            ErrorMessage = String.Empty
            Dim limit As Single = If(SMLDW > 0, SMLDW, If(PLDW > 0, PLDW, TypeLimit(AircraftType, 2)))
            If ApCodeDest.Trim = String.Empty OrElse limit <= 0 Then
                ErrorMessage = "Destination airport or landing weight missing."
                Return 2
            End If
            Mrlw = limit : MRLWDispatch = limit : MRLWInflight = limit
            MrlwLimitCodeDispatch = "S" : MrlwLimitTextDispatch = "Structural"
            SolutionID = NextSolution()
            Return 0
        End Function

        Private Shared s_Solutions As Integer

        Private Shared Function NextSolution() As String
            Return CStr(Threading.Interlocked.Increment(s_Solutions))
        End Function

        ''' <summary>
        ''' The structural limit of the aircraft type in aircraft.txt (a line "type;MTOW;MLW", lb):
        ''' column 1 MTOW, 2 MLW; 0 for a type that it does not list.
        ''' </summary>
        Private Shared Function TypeLimit(type As String, column As Integer) As Single
            Using reader As New IO.StreamReader(GetType(AdTLCalc).Assembly.GetManifestResourceStream("aircraft.txt"))
                Do While reader.Peek() >= 0
                    Dim fields() As String = reader.ReadLine().Split(";"c)
                    If fields(0) = type.Trim.ToUpperInvariant Then Return Single.Parse(fields(column), Globalization.CultureInfo.InvariantCulture)
                Loop
            End Using
            Return 0
        End Function

        ''' <summary>
        ''' Takes the flight's report request (the release data): 0 when taken, -1 (takeoff parameters
        ''' missing) without origin or planned takeoff weight, -2 (landing parameters missing) without
        ''' destination or planned landing weight.
        ''' </summary>
        Public Function RequestReport() As Integer
            If ApCodeOrigin.Trim = String.Empty OrElse PTOW <= 0 Then Return -1
            If ApCodeDest.Trim = String.Empty OrElse PLDW <= 0 Then Return -2
            Return 0
        End Function

        ''' <summary>Forgets every input and result.</summary>
        Public Sub Clear()
            For Each p As Reflection.PropertyInfo In Me.GetType().GetProperties()
                If Not p.CanWrite Then Continue For
                If p.PropertyType Is GetType(String) Then
                    p.SetValue(Me, String.Empty)
                ElseIf p.PropertyType.IsValueType Then
                    p.SetValue(Me, Activator.CreateInstance(p.PropertyType))
                Else
                    CallByName(p.GetValue(Me), "Clear", CallType.Method)
                End If
            Next
        End Sub
    End Class

    ''' <summary>A runway of a multi-runway calculation and its result.</summary>
    Public Class clsMultiRunway
        Public Property Id As String = String.Empty
        Public Property OffsetBrakeRelease As Single
        Public Property OffsetLiftoff As Single
        Public Property IsSelected As Boolean
        Public Property MRTLW As Single
        Public Property Ranking As Integer
        Public Property SolutionID As String = String.Empty
        Public Property LimitCode As String = String.Empty
        Public Property LimitText As String = String.Empty
        Public Property ErrMsg As String = String.Empty
        Public Property InfoMsg As String = String.Empty
        Public Property Flap As Single
        Public Property WindComp As Single
        Public Property GustWindComp As Single
        Public Property CrossWindComp As Single
        Public Property GustCrossWindComp As Single
        Public Property AircraftData As String = String.Empty
        Public Property RunwayData As String = String.Empty
        Public Property OptionCodes As New clsOptionCodes
        Public Property SwitchMessages As New Collection
    End Class

    ''' <summary>The runways of a multi-runway calculation; item is 1-based.</summary>
    Public Class clsMultiRunways
        Private ReadOnly _runways As New List(Of clsMultiRunway)
        Public Function Add(id As String, offsetBrakeRelease As Single, offsetLiftoff As Single, isSelected As Boolean) As Boolean
            If String.IsNullOrWhiteSpace(id) Then Return False
            _runways.Add(New clsMultiRunway With {.Id = id, .OffsetBrakeRelease = offsetBrakeRelease, .OffsetLiftoff = offsetLiftoff, .IsSelected = isSelected})
            Return True
        End Function
        Public ReadOnly Property Count As Integer
            Get
                Return _runways.Count
            End Get
        End Property
        Public Function item(index As Short) As clsMultiRunway
            Return _runways(index - 1)
        End Function
        Public Sub Clear()
            _runways.Clear()
        End Sub
    End Class

    ''' <summary>An option code and its value.</summary>
    Public Class clsOptionCode
        Public Property Name As String
        Public Property Value As String
    End Class

    ''' <summary>Option codes handed to the engine; item is 1-based.</summary>
    Public Class clsOptionCodes
        Private ReadOnly _codes As New List(Of clsOptionCode)
        Public Sub Add(name As String, value As String)
            _codes.Add(New clsOptionCode With {.Name = name, .Value = value})
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _codes.Count
            End Get
        End Property
        Public Function item(index As Integer) As clsOptionCode
            Return _codes(index - 1)
        End Function
        Public Sub Clear()
            _codes.Clear()
        End Sub
    End Class
End Namespace

Namespace AdEaglERInterop
    ''' <summary>En-route (driftdown) engine.</summary>
    Public Class AdErCalc
        Public Property AircraftID As String = String.Empty
        Public Property AircraftType As String = String.Empty
        Public Property ApCodeOrigin As String = String.Empty
        Public Property EngineType As String = String.Empty
        Public Property ErrorMessage As String = String.Empty
        Public Property M1METW As Single
        Public Property M2METW As Single
        Public Property MELCDLs As Collection = New Collection
        Public Property OptionCodes As clsOptionCodes = New clsOptionCodes
        Public Property SwitchMessages As Collection = New Collection
        Public Property System As String = String.Empty
        Public Property UnsuitableApts As clsUnsuitableApts = New clsUnsuitableApts
        Public Property Username As String = String.Empty
        Public Property XmlRequest As String = String.Empty
        Public Property atcCode As String = String.Empty
        Public Property solutionID As String = String.Empty
        Public Property xmlResults As String = String.Empty
        Public Property AltType As Integer
        Public Property ApCodeAlt As String = String.Empty
        Public Property ApCodeDest As String = String.Empty
        Public Property CalcMethod As Integer
        Public Property CalcType As Integer
        Public Property FlightNum As String = String.Empty
        Public Property Left As Integer
        Public Property RequestID As String = String.Empty
        Public Property SDD As String = String.Empty
        Public Property STD As String = String.Empty
        Public Property Top As Integer
        Public Property TopMost As Boolean

        ''' <summary>User parameters: 0 when the request names origin and destination, else 2.</summary>
        Public Function GetEnrouteUserParms(mode As Integer) As Integer
            ErrorMessage = String.Empty
            If ApCodeOrigin.Trim = String.Empty OrElse ApCodeDest.Trim = String.Empty Then
                ErrorMessage = "Origin or destination airport missing."
                Return 2
            End If
            Return 0
        End Function

        ''' <summary>
        ''' En-route calculation: the result element answers the request's root (PelvaRexRequest gets
        ''' PelvaRexResult, any other ENDU_REQUEST) and lists the unsuitable airports it was given.
        ''' </summary>
        Public Function CalcEnroute() As Integer
            Dim code As Integer = GetEnrouteUserParms(0)
            If code <> 0 Then Return code
            Dim request As New Xml.XmlDocument
            request.LoadXml(XmlRequest)
            Dim result As New Xml.XmlDocument
            Dim root As Xml.XmlElement = result.CreateElement(If(request.DocumentElement.Name = "PelvaRexRequest", "PelvaRexResult", "ENDU_REQUEST"))
            root.SetAttribute("REQID", RequestID)
            root.SetAttribute("ORIGIN", ApCodeOrigin)
            root.SetAttribute("DEST", ApCodeDest)
            For Each apt As KeyValuePair(Of Integer, String) In UnsuitableApts.Items
                Dim e As Xml.XmlElement = result.CreateElement("unsuitableApt")
                e.SetAttribute("type", apt.Key.ToString())
                e.InnerText = apt.Value
                root.AppendChild(e)
            Next
            result.AppendChild(root)
            xmlResults = result.OuterXml
            solutionID = ApCodeOrigin & "-" & ApCodeDest
            Return 0
        End Function

        ''' <summary>Forgets the flight's inputs and results.</summary>
        Public Sub Clear()
            ErrorMessage = String.Empty : xmlResults = String.Empty : XmlRequest = String.Empty
            ApCodeOrigin = String.Empty : ApCodeDest = String.Empty : ApCodeAlt = String.Empty
            SwitchMessages.Clear() : MELCDLs.Clear() : OptionCodes.Clear() : UnsuitableApts.Clear()
        End Sub
    End Class

    ''' <summary>Option codes of an en-route calculation.</summary>
    Public Class clsOptionCodes
        Inherits AdEagleInterop.clsOptionCodes
    End Class

    ''' <summary>Airports an en-route calculation may not use, with their type code (0 calculated, 1 user, 2 exclude).</summary>
    Public Class clsUnsuitableApts
        Public ReadOnly Property Items As New List(Of KeyValuePair(Of Integer, String))
        Public Sub Add(type As Integer, apCode As String)
            Items.Add(New KeyValuePair(Of Integer, String)(type, apCode))
        End Sub
        Public Sub Clear()
            Items.Clear()
        End Sub
    End Class
End Namespace
