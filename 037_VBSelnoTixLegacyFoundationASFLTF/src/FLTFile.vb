' Holds the inputs and results of one flight calculation as plain public fields, most of them
' text. Numeric and flag-like values are kept as strings. Route, procedure and airport data sit in
' lists, some created when the object is built and others left as Nothing until the first matching
' Add call. Each Add method takes one text line, builds the element type's object from it through
' that type's constructor, and appends it, creating the list first if needed. MagicStringWithTime
' combines callsign, date, time and airports into one hyphen-joined key, or returns an empty
' string when a required part is missing.
Option Explicit On 
Option Strict On
Imports System.Collections.Generic


Public Class FLTFile


    ''' <summary>
    ''' Departure procedure kind for the alternate-departure fields. A DepType field that is never
    ''' assigned holds 0, which is SID, so DEPTYPEALT1 and DEPTYPEALT2 read as SID until set.
    ''' </summary>
    Enum DepType
        SID
        MAP
    End Enum


    ''' <summary>
    ''' Fields initialised to "" can be concatenated or compared without a Nothing check. Fields
    ''' declared without an initialiser, such as SIDSource or LastCargoValue, stay Nothing until
    ''' assigned, and code reading them must allow for that.
    ''' </summary>
    Public Gufi As String = ""


    Public FLTVersion As String = ""
    Public Ident As String = ""
    Public CommercialFlightNumber As String = ""
    Public ATCId As String = ""
    Public ADEP As String = ""
    Public DEST As String = ""
    ''' <summary>
    ''' These offsets and daylight-saving values are stored as text, so any arithmetic needs a parse
    ''' first. An empty string marks a value that was never set, and parsing it as-is fails.
    ''' </summary>
    Public ADEPDaylightSavingInSec As String = ""
    Public DESTDaylightSavingInSec As String = ""
    Public ALT1DaylightSavingInSec As String = ""
    Public ALT2DaylightSavingInSec As String = ""
    Public ADEPTimeZoneOffsetInSec As String = ""
    Public DESTTimeZoneOffsetInSec As String = ""
    Public ALT1TimeZoneOffsetInSec As String = ""
    Public ALT2TimeZoneOffsetInSec As String = ""
    Public AircraftId As String = ""
    Public AircraftConfiguration As String = ""
    Public ApplicationVersion As String = ""
    Public STD As String = ""

    Public ScheduledTimeOfArrival As String = ""
    Public DOF As String = ""

    ''' <summary>
    ''' Booleans here start as False, so every option flag in this class is off until explicitly
    ''' set.
    ''' </summary>
    Public IsReclearenceFlight As Boolean

    Public RIFDP As String = ""
    Public ATCRoute As String = ""
    Public ALT1 As String = ""
    Public ALT2 As String = ""
    Public TotalPAX As String = ""
    Public TotalPAXWeight As String = ""
    Public TotalLuggage As String = ""
    ''' <summary>
    ''' This is the only string field in the class that starts out non-empty. A luggage total
    ''' without an explicit unit is therefore read as POUND.
    ''' </summary>
    Public TotalLuggageUnit As String = "POUND"

    Public Captain As String = ""
    Public CoPilot As String = ""
    Public CabinAttendant1 As String = ""
    Public CabinAttendant2 As String = ""
    Public CabinAttendant3 As String = ""
    Public CabinAttendant4 As String = ""
    Public CabinAttendant5 As String = ""
    Public AdditionalCrewMember1 As String = ""
    Public AdditionalCrewMember2 As String = ""
    Public Disp As String = ""
    Public NumberOfMales As String = ""
    Public NumberOfFemales As String = ""
    Public NumberOfChildren As String = ""
    Public NumberOfInfants As String = ""
    Public AutoManual As String = ""


    Public UniqueId As String = ""
    Public FL As String = ""
    Public FLA1 As String = ""
    Public FLA2 As String = ""
    Public FLDALT As String = ""

    Public Status As String = ""

    Public ATC As String = ""
    Public ATCA1 As String = ""
    Public ATCA2 As String = ""
    Public ATCDALT As String = ""

    Public RouteSource As String = ""
    Public RouteId As String = ""
    Public RouteName As String = ""
    Public RouteRemark As String = ""
    Public Alt1RouteSource As String = ""
    Public Alt1RouteId As String = ""
    Public Alt1RouteName As String = ""
    Public Alt1RouteRemark As String = ""
    Public Alt2RouteSource As String = ""
    Public Alt2RouteId As String = ""
    Public Alt2RouteName As String = ""
    Public Alt2RouteRemark As String = ""
    Public LastOptimizedRouteTime As String = ""

    Public ActualFuel As String = ""

    Public FMS As String = ""
    Public NextLegFuelPolicy As String = ""

    Public CompanyFuel As String = ""

    Public FuelPolicyCode As String = ""
    Public FuelPolicyValue As String = ""

    Public FuelPolicyValueTime As String = ""

    Public IsRCFFlight As String = ""
    Public RCFAirport As String = ""


    Public RCFWaypoint As String = ""
    Public RCFRoute As String = ""
    Public RCFALT As String = ""
    Public RCFALTRoute As String = ""

    ''' <summary>
    ''' Both route lists for the second RCF destination are created with the object. Readers can
    ''' enumerate them without a Nothing check as long as no one assigns Nothing to them.
    ''' </summary>
    Public ATCWaypointListRCFDest2 As New List(Of FLTRoutePoint)
    Public CompleteRoutePathRCFDest2 As New List(Of FLTRoutePoint)
    Public DistRCFDest2 As String = ""

    Public ATCWaypointListRCFDest2Alt As New List(Of FLTRoutePoint)
    Public CompleteRoutePathRCFDest2Alt As New List(Of FLTRoutePoint)
    Public DistRCFDest2Alt As String = ""


    Public IsERAFlight As String = ""
    Public ERAAirport As String = ""

    Public IsEropsEtops As String = ""

    ''' <summary>
    ''' These collections are declared as IEnumerable and start as Nothing. The Add methods create
    ''' them as List(Of T) and cast back to List to append. Anything assigned here from outside must
    ''' therefore be a List(Of T) of the same element type, or the cast in the matching Add method
    ''' throws InvalidCastException.
    ''' </summary>
    Public ExOPSAirportList As IEnumerable(Of PPSFLTAirport)
    Public ETOPSCirclesList As IEnumerable(Of PPSFLTETOPSCircle)

    Public StandardAlternateAirportList As IEnumerable(Of PPSFLTAirport)
    Public StandardAlternateATCRouteList As IEnumerable(Of PPSFLTATCRoute)

    Public AvailableAdequateAirportList As IEnumerable(Of PPSFLTAirport)
    ''' <summary>
    ''' This flag travels with AvailableAdequateAirportList, but nothing in this class reads it.
    ''' Filling the list does not depend on it.
    ''' </summary>
    Public AllowFilterAdequateAirports As Boolean

    Public DriftdownAirportList As IEnumerable(Of PPSFLTAirport)

    Public EtopsAlternates As String = ""
    Public EtopsMinutes As String = ""
    Public EtopsMiles As String = ""
    Public WindType As String = ""
    Public WindTypeValue As String = ""

    Public WindMonth As String = ""
    Public WindProb As String = ""

    Public TaxiDeviation As String = ""

    Public CargoMassDistr As String = ""
    Public FuelMassDistr As String = ""
    Public CrewMassDistr As String = ""
    Public PaxMassDistr As String = ""

    Public PaxDistr As String = ""

    Public PaxTypeString As String = ""

    ''' <summary>
    ''' The collapse and hide flags all default to False, so every section starts expanded and shown
    ''' unless a caller changes them.
    ''' </summary>
    Public MainRouteSIDCollapsed As Boolean
    Public MainRouteSTARCollapsed As Boolean
    Public AlternateRouteSIDMissedApproachCollapsed As Boolean
    Public AlternateRouteSTARCollapsed As Boolean
    Public ClimbDescendSpeedsHide As Boolean

    Public ClimbProfile As String = ""
    Public CruiseProfileType As String = ""
    Public CruiseProfile As String = ""
    Public CruiseProfileStarTxtCruise As String = ""
    Public AlternateCruiseProfile As String = ""
    Public TakeOffAlternate As String = ""
    Public DescendProfile As String = ""
    Public InterpolatedCruiseProfileMachIndex As String = ""

    Public SIDId As String = ""
    ''' <summary>
    ''' Unlike SIDId just above, this field has no initialiser and stays Nothing rather than "". The
    ''' same applies to STARSource.
    ''' </summary>
    Public SIDSource As String
    Public STARId As String = ""
    Public STARSource As String
    Public ApproachId As String = ""

    'Type Of operation Summerstand
    Public TypeOfOperation As String

    'airdata
    Public UseStandardLuggage As Boolean

    Public SchGuid As String = ""

    Public ForceTOCTOD As Boolean
    Public MinContigencyFuel As String = ""
    Public ContigencyPercentage As String = ""
    Public ContigencyMinutes As String = ""
    Public CalculateContigencyToAlternates As Boolean
    Public IncludeContigencyTimeInEndurance As Boolean
    Public ContingencyPercentageToDPPAlternate As String = ""
    Public ContingencyFuelIsFixed As Boolean
    Public ContingencyMinutesIsLesser As Boolean
    Public DefaultSIDDistance As String = ""
    Public DefaultSTARDistance As String = ""
    Public UseLSS As Boolean
    Public UseFSS As Boolean
    Public AlternativeCruiseProfileId As String = ""
    Public SecondAlternativeCruiseProfileId As String = ""
    Public FLOMLoweredWeight As String = ""
    Public TaxiOutFuel As String = ""
    Public TaxiInFuel As String = ""
    Public TaxiOutTime As String = ""
    Public TaxiInTime As String = ""
    Public DestApproachFuel As String = ""
    Public AltApproachFuel As String = ""
    Public MinAltFuel As String = ""
    Public BallastFuel As String = ""
    Public ATCOtherInfo As String = ""
    Public ATCDispatcherOtherInfoItem18 As String = ""
    Public CalculatedFuel As String = ""

    Public AllowCargoOffLoad As Boolean


    ''' <summary>
    ''' The crew and catering fields below also have no initialiser, so each starts as Nothing.
    ''' </summary>
    Public LastCargoValue As String
    Public ZZZZAsDep As Boolean
    Public ZZZZAsDest As Boolean

    Public CrewNames As String
    Public CrewWeights As String
    Public CrewArms As String
    Public CrewGSMNumbers As String
    Public CrewIdNumbers As String
    Public CrewRoles As String

    Public CateringWeight As String
    Public CateringArm As String
    Public FBOTypeOfAircraft As String = ""
    Public FBOAircraftTailnumber As String = ""
    Public FBOTrueAirSpeed As String = ""
    Public ATCEquipment As String = ""
    Public ATCSSR As String = ""
    Public ATCTypeOfFlight As String = ""
    Public IncludeSIDSTARInATCRoute As Boolean
    Public IncludeSIDInATCRoute As Boolean
    Public IncludeSTARInATCRoute As Boolean
    Public ATCFlightRules As String
    'FLTRCF

    Public MinimumGainLoss As String = ""
    Public ExtraFuelUpperBound As String = ""

    Public STAYTime As String = ""
    Public STAYFuel As String = ""
    Public STAYInfo As String = ""

    ''' <summary>
    ''' The stay list is created with the object, separately from the STAYTime, STAYFuel and
    ''' STAYInfo strings above. Nothing here keeps the list and those strings in step.
    ''' </summary>
    Public Stay As New List(Of FLTStayInfo)

    Public UseSpecifiedATCRoutingForFiling As Boolean

    Public DisableFuelChecks As Boolean

    Public FuelCheckAtLeastEvery As String = ""
    Public NONJAR As Boolean

    Public AircraftSource As String = ""
    Public AircraftData As String = ""

    Public PPSCalculationMode As String
    Public NextLegMinReqFuel As String = ""
    Public NextLegActFuel As String = ""
    Public NextLegFuel As String = ""
    Public NextLegsFormat As String = ""

    ''' <summary>
    ''' Stays Nothing until AddFLTNextLeg runs for the first time. Callers reading next legs before
    ''' any were added must check for Nothing first.
    ''' </summary>
    Public FLTNextLegList As List(Of PPSFLTNextLeg)

    Public DisableAutomaticETOPSAddFuel As Boolean
    Public DisableETOPS_E_ENT_E_EXT As Boolean
    Public DisableETPPoints As Boolean
    Public UseALT2AsInfoOnly As Boolean
    Public UseIsolatedAerodromeProcedure As Boolean

    Public DisableOverflightCostCalculation As Boolean

    Public DisableFLOMTable As Boolean
    Public DisableAdequateAirportSearch As Boolean

    ' Holding and additional Fuel information
    Public FinalFuelInLbs As String
    ''' <summary>
    ''' The holding and additional-fuel fields here have no initialiser and start as Nothing. The
    ''' four HoldingFuelCruiseProfile fields are the exception and start as "".
    ''' </summary>
    Public AdditionalFuelInLbs As String
    Public HoldingType As String
    Public HoldingFuelManuel As String
    Public HoldingSpecification As String
    Public HoldingFuelCruiseProfileType As String = ""
    Public HoldingFuelCruiseProfile As String = ""
    Public HoldingFuelCruiseProfileStarTxtCruise As String = ""
    Public InterpolatedHoldingFuelCruiseProfileMachIndex As String = ""
    Public FinalFuelInMin As String
    Public AdditionalFuelInMin As String
    Public FuelPolicyComment As String

    Public Driftdown As String

    ''' <summary>
    ''' Auto-implemented properties behave like the fields around them, except they can be bound or
    ''' observed as properties. The string ones default to Nothing.
    ''' </summary>
    Public Property AircraftPrice As String
    Public Property FuelCostPerLiter As String
    Public Property FuelCostPerLbs As String
    Public Property FuelPriceCurrency As String


    Public DepFuelPrice As String = ""
    Public DepFuelPriceCurrency As String
    Public DestFuelPrice As String = ""
    Public DestFuelPriceCurrency As String

    Public ShowMassBalanceWarnings As Boolean

    Public UseEuroAsDefaultCurrency As Boolean

    Public Property AvoidFIR As String
    Public Property AllowUnderFuel As Boolean
    Public Property AccountName As String
    Public Property Freetext1 As String
    Public Property Freetext2 As String
    Public Property Freetext3 As String

    Public Property EnableFlightlevelOptimization As Boolean


    Public AFTNAddresses As String
    Public DeselectedAFTNAddresses As String

    Public LoadType As String = ""
    Public ShouldCarryMaxLoad As Boolean
    Public AircraftSpeedDeviation As String
    Public FuelBurnDeviation As String
    'Actual Fuel Calculations

    Public AircraftFuelDevPct As String
    Public AircraftDryEmptyMass As String
    Public AircraftDryEmptyArm As String
    Public DryOperatingMass As String
    Public DryOperatingMassUserSpecified As String

    Public DryOperatingMassArm As String = ""
    Public DryOperatingIndexWithTwoDecimals As String = ""
    Public DryOperatingIndexWithOneDecimal As String = ""
    Public TakeOffMassLimit As String
    Public TakeOffMassLimitStructural As String
    Public TakeOffMassLimitUserSpecified As String
    Public TakeOffMassLimitRunwayAnalysis As String
    Public TakeOffMassLimitDriftdownAnalysis As String
    Public LandingMassLimit As String
    Public LandingMassLimitUserSpecified As String
    Public LandingMassLimitRunwayAnalysis As String
    Public ZeroFuelMass As String

    Public CalculationType As String = ""
    Public FooterTextPart As String = ""
    Public RWATLR As String

    'PDP Flight
    Public IsPDPFlight As Boolean

    'PDP
    Public PDPAlternate As String
    Public PDPPoint As String
    Public PDPPointLat As String
    Public PDPPointLon As String
    Public PDPRoutePointIndex As String
    Public PDPATCRoute As String
    Public PDPTripFuel As String
    Public PDPTripTime As String

    'RCF
    Public FuelRuleName As String
    Public FuelRuleRemark As String
    Public FuelRuleFinalReserveAltitude As String
    Public FuelRuleFuelFlowType As String
    Public FuelRuleContigencyFuelPercentage As String

    Public IncludeContingencyFuelInRcfHeader As Boolean
    Public IncludeTimeForContingencyFuel As Boolean

    Public CustomTypeOfFlight As String

    'Profile
    Public TopText As IEnumerable(Of String)
    ''' <summary>
    ''' These three text sequences start as Nothing and no method in this class fills them. They
    ''' must be assigned whole, for example as an array or a list.
    ''' </summary>
    Public NavText As IEnumerable(Of String)
    Public EndText As IEnumerable(Of String)

    Public Property OptimumFlightLevelMinimumFlightLevel As String
    Public Property OptimumFlightLevelMaximumFlightLevel As String

    Public Property IcingPercentage As String

    ''' <summary>
    ''' A Guid property defaults to Guid.Empty, so an unassigned calculation id reads as all zeros
    ''' rather than Nothing.
    ''' </summary>
    Public Property CalculationId As Guid
    Public Property ContingencyFuelDepDest As String
    Public Property ContingencyFuelDepDestIfERAEnabled As String
    Public Property ContingencyFuelDESTALTN As String

    Public Property IsERAAirportRequired As Boolean

    Public Property RCFFuelDPDest As String
    Public Property RCFFuelDepRCFDest2 As String
    Public Property RCFFuelDepDest2IfERAEnabled As String
    Public Property RCFFuelDEST2ALTN As String

    Public Property IsRCFERAAirportRequired As Boolean
    Public Property IsRCFERAFlight As Boolean

    Public Property UseEasaFuelScheme As Boolean
    Public Property AvoidCountry As String
    'Distances

    Public SIDDistance As String = ""
    ''' <summary>
    ''' Main-route procedure distances start as "". The alternate and take-off-alternate distances
    ''' further down have no initialiser and start as Nothing.
    ''' </summary>
    Public AdditionalSIDDistance As String = ""
    Public STARDistance As String = ""
    Public AdditionalSTARDistance As String = ""
    Public ApproachDistance As String = ""

    Public ArrivalPoint As String = ""
    Public DeparturePoint As String = ""

    Public ArrivalPointALT1 As String = ""
    Public ArrivalPointALT2 As String = ""
    Public ArrivalPointTOALT As String = ""

    Public DepartureInfo As String = ""
    Public ArrivalInfo As String = ""
    Public ArrivalALT1Info As String = ""
    Public ArrivalALT2Info As String = ""
    Public ArrivalTOALTInfo As String = ""
    Public DepartureProcedureType As String = ""

    'Route Points

    Public ATCWaypointList As New List(Of FLTRoutePoint)
    Public CompleteRoutePath As New List(Of FLTRoutePoint)

    ''' <summary>
    ''' Each leg has a pair of lists: the ATC waypoint list and the complete route path. The pairs
    ''' are for the main route, ALT1, ALT2, DAlt and PDP. All are created with the object and
    ''' nothing here keeps a pair's two lists consistent with each other.
    ''' </summary>
    Public ATCWaypointListAlt1 As New List(Of FLTRoutePoint)
    Public CompleteRoutePathAlt1 As New List(Of FLTRoutePoint)

    Public ATCWaypointListAlt2 As New List(Of FLTRoutePoint)
    Public CompleteRoutePathAlt2 As New List(Of FLTRoutePoint)

    Public ATCWaypointListDAlt As New List(Of FLTRoutePoint)
    Public CompleteRoutePathDAlt As New List(Of FLTRoutePoint)

    Public ATCWaypointListPDP As New List(Of FLTRoutePoint)
    Public CompleteRoutePathPDP As New List(Of FLTRoutePoint)

    ''' <summary>
    ''' SID, STAR and approach points use FLTPoint, while the waypoint and route-path lists above
    ''' use FLTRoutePoint.
    ''' </summary>
    Public STARPoints As New List(Of FLTPoint)
    Public SIDPoints As New List(Of FLTPoint)

    Public ApproachPathIdentifier As String

    Public ApproachPoints As New List(Of FLTPoint)
    Public STARALT1Points As New List(Of FLTPoint)

    Public ApproachALT1PathIdentifier As String
    Public ApproachALT1Points As New List(Of FLTPoint)

    Public STARALT2Points As New List(Of FLTPoint)
    Public ApproachALT2PathIdentifier As String
    Public ApproachALT2Points As New List(Of FLTPoint)

    Public STARTTOPoints As New List(Of FLTPoint)
    Public ApproachTOALTPathIdentifier As String
    Public ApproachTOALTPoints As New List(Of FLTPoint)

    Public DEPALT1Points As New List(Of FLTPoint)
    Public DEPALT2Points As New List(Of FLTPoint)
    Public DEPTOALTPoints As New List(Of FLTPoint)

    Public STARALT1Distance As String
    Public AdditionalSTARALT1Distance As String
    Public ApproachALT1Distance As String

    Public DEPALT1Distance As String
    Public AdditionalDEPALT1Distance As String

    Public DEPALT2Distance As String
    Public AdditionalDEPALT2Distance As String

    Public DEPTODistance As String
    Public AdditionalDEPTODistance As String

    Public STARALT2Distance As String
    Public AdditionalSTARALT2Distance As String
    Public ApproachALT2Distance As String

    Public STARTODistance As String
    Public AdditionalSTARTODistance As String

    Public ApproachTOALTDistance As String


    Public STARALT1Id As String
    Public STARALT1Source As String
    Public ApproachALT1Id As String

    Public STARALT2Id As String
    Public STARALT2Source As String
    Public ApproachALT2Id As String

    Public STARTOALTId As String
    Public STARTOALTSource As String
    Public ApproachTOALTId As String

    Public DEPALT1Id As String = ""
    ''' <summary>
    ''' Defaults to SID because that is the enum's zero value. A caller that never sets this field
    ''' cannot be told apart from one that chose SID.
    ''' </summary>
    Public DEPTYPEALT1 As DepType
    Public DEPALT1Source As String

    Public DEPALT2Id As String = ""
    Public DEPTYPEALT2 As DepType
    Public DEPALT2Source As String

    Public DEPTOALTId As String = ""
    Public DEPTOALTSource As String

    'Airport Data
    Public DepartureRunway As String
    Public DestinationRunway As String
    Public ALT1Runway As String
    Public ALT2Runway As String
    Public TOALTRunway As String

    Public ORIG As String

    Public CodePrfx As String

    'Airport Master List Info
    Public AptDataList As New List(Of String)


    'RCF Landing Report Data
    Public AirportCategory As String = ""

    'TTR Data

    Public MELATCEquip As String = ""
    Public MELEtopsMinDecrease As String = ""
    Public MELFuelDevPct As String = ""
    Public MELSpeedDevPct As String = ""
    ''' <summary>
    ''' The MEL remark and item-number lists are created empty with the object. The class does not
    ''' keep their lengths or order in step.
    ''' </summary>
    Public MELRemarkList As New List(Of String)
    Public MELItemNumberList As New List(Of String)

    Public FuelStatNoOfFlights As String = ""
    Public FuelStat95Pct As String = ""
    Public FuelStat99Pct As String = ""
    Public FuelStatNotes As String = ""

    Public ScheduleFlightId As String = ""
    Public ExternalFlightId As String = ""
    Public URFMilitaryId As String = ""
    Public URFId As String = ""


    ''' <summary>
    ''' Explicitly Nothing, so holding no pass-through data is shown by Nothing rather than by an
    ''' empty list. AddPassThroughData creates the list on first use.
    ''' </summary>
    Public PassThroughDataList As List(Of String) = Nothing

    'ERops Seops
    Public EROPS As String = ""
    ''' <summary>
    ''' Starts as Nothing rather than "", so String.IsNullOrEmpty is the check that covers both the
    ''' never-set and the empty case.
    ''' </summary>
    Public DistCompareToleranceInNM As String = Nothing

    Public DrawSingleEngineOpsAirports As Boolean
    ''' <summary>
    ''' These lists already exist when the object is built. The Nothing checks in
    ''' AddSingleEngineAirport and AddSingleEngineSequence only matter if a caller has set the field
    ''' to Nothing.
    ''' </summary>
    Public SingleEngineOpsAirports As New List(Of PPSFLTSEOpsAirport)
    Public SingleEngineOpsSequences As New List(Of PPSFLTSEOpsSequence)



    ''' <summary>
    ''' The settings object is Nothing until a caller assigns it. Nothing in this class creates it.
    ''' </summary>
    Public PPSSettings As PPSFLTSettings

    Public FlightCalculationType As String

    ''' <summary>
    ''' Lines are kept in the order received, with duplicates and empty strings appended as they
    ''' are. No parsing happens, unlike the other Add methods.
    ''' </summary>
    Public Sub AddPassThroughData(ByVal Line As String)
        If (PassThroughDataList Is Nothing) Then
            PassThroughDataList = New List(Of String)
        End If
        PassThroughDataList.Add(Line)
    End Sub

    ''' <summary>
    ''' Each call parses one line through the PPSFLTAirport constructor and appends the result.
    ''' Duplicate lines give duplicate entries. Whatever that constructor does with a malformed line
    ''' happens here, before anything is added.
    ''' </summary>
    Public Sub AddETOPSAirport(ByVal AirportLine As String)
        If (ExOPSAirportList Is Nothing) Then
            ExOPSAirportList = New List(Of PPSFLTAirport)
        End If
        Dim Airport As New PPSFLTAirport(AirportLine)
        CType(ExOPSAirportList, List(Of PPSFLTAirport)).Add(Airport)
    End Sub

    ''' <summary>
    ''' The list is created before the header check. So after a call with only a header line,
    ''' ETOPSCirclesList is an empty list rather than Nothing.
    ''' </summary>
    Public Sub AddETOPSCircle(ByVal CircleLine As String)
        If (ETOPSCirclesList Is Nothing) Then
            ETOPSCirclesList = New List(Of PPSFLTETOPSCircle)
        End If
        ' Skips the column-header line rather than parsing it as a circle. StartsWith here is
        ' case-sensitive and matches any longer line too, so a line like "APT;TYPE;DIST;TIME;X" is
        ' skipped as well. If CircleLine is Nothing, StartsWith throws NullReferenceException.
        ' This is the only Add method that filters a header line.
        If (CircleLine.StartsWith("APT;TYPE;DIST;TIME") = False) Then
            Dim Circle As New PPSFLTETOPSCircle(CircleLine)
            CType(ETOPSCirclesList, List(Of PPSFLTETOPSCircle)).Add(Circle)
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as AddETOPSAirport, but for the standard alternate list. No header filtering is
    ''' done, so a header line would be parsed as an airport.
    ''' </summary>
    Public Sub AddStandardAlternateAirport(ByVal AirportLine As String)
        If (StandardAlternateAirportList Is Nothing) Then
            StandardAlternateAirportList = New List(Of PPSFLTAirport)
        End If
        Dim Airport As New PPSFLTAirport(AirportLine)
        CType(StandardAlternateAirportList, List(Of PPSFLTAirport)).Add(Airport)
    End Sub

    ''' <summary>
    ''' Parses one line into a PPSFLTATCRoute and appends it. The order of the calls becomes the
    ''' order of the list.
    ''' </summary>
    Public Sub AddStandardAlternateATCRoute(ByVal ATCRouteLine As String)
        If (StandardAlternateATCRouteList Is Nothing) Then
            StandardAlternateATCRouteList = New List(Of PPSFLTATCRoute)
        End If
        Dim ATCRoute As New PPSFLTATCRoute(ATCRouteLine)
        CType(StandardAlternateATCRouteList, List(Of PPSFLTATCRoute)).Add(ATCRoute)
    End Sub

    ''' <summary>
    ''' Appends to the adequate-airport list in call order, without checking
    ''' AllowFilterAdequateAirports or looking for duplicates.
    ''' </summary>
    Public Sub AddAdequateAirport(ByVal AirportLine As String)
        If (AvailableAdequateAirportList Is Nothing) Then
            AvailableAdequateAirportList = New List(Of PPSFLTAirport)
        End If
        Dim Airport As New PPSFLTAirport(AirportLine)
        CType(AvailableAdequateAirportList, List(Of PPSFLTAirport)).Add(Airport)
    End Sub

    ''' <summary>
    ''' Same lazy-create-then-append pattern for driftdown airports, each parsed by the
    ''' PPSFLTAirport constructor.
    ''' </summary>
    Public Sub AddDriftdownAirport(ByVal AirportLine As String)
        If (DriftdownAirportList Is Nothing) Then
            DriftdownAirportList = New List(Of PPSFLTAirport)
        End If
        Dim Airport As New PPSFLTAirport(AirportLine)
        CType(DriftdownAirportList, List(Of PPSFLTAirport)).Add(Airport)
    End Sub

    ''' <summary>
    ''' Appends directly to the typed List field, so no cast is needed, unlike the
    ''' IEnumerable-backed methods above.
    ''' </summary>
    Public Sub AddSingleEngineAirport(ByVal AirportLine As String)
        If (SingleEngineOpsAirports Is Nothing) Then
            SingleEngineOpsAirports = New List(Of PPSFLTSEOpsAirport)
        End If
        Dim Airport As PPSFLTSEOpsAirport = New PPSFLTSEOpsAirport(AirportLine)
        SingleEngineOpsAirports.Add(Airport)
    End Sub

    ''' <summary>
    ''' Sequences are appended in call order. Nothing here links them to entries in
    ''' SingleEngineOpsAirports.
    ''' </summary>
    Public Sub AddSingleEngineSequence(ByVal SequenceLine As String)
        If (SingleEngineOpsSequences Is Nothing) Then
            SingleEngineOpsSequences = New List(Of PPSFLTSEOpsSequence)
        End If
        Dim Sequence As PPSFLTSEOpsSequence = New PPSFLTSEOpsSequence(SequenceLine)
        SingleEngineOpsSequences.Add(Sequence)
    End Sub

    ''' <summary>
    ''' The first call creates FLTNextLegList. Each later call parses one more line and appends it.
    ''' </summary>
    Public Sub AddFLTNextLeg(ByVal FLTNextLegLine As String)
        If (FLTNextLegList Is Nothing) Then
            FLTNextLegList = New List(Of PPSFLTNextLeg)
        End If
        Dim NextLeg As PPSFLTNextLeg = New PPSFLTNextLeg(FLTNextLegLine)
        FLTNextLegList.Add(NextLeg)
    End Sub

    ''' <summary>
    ''' Builds the key ATCId-DOF-STD-ADEP-DEST. For example, ATCId "AB12", DOF "D", STD "T", ADEP
    ''' "AAAA" and DEST "BBBB" give "AB12-D-T-AAAA-BBBB". DOF and STD are not checked. If both are
    ''' empty, the same values give "AB12---AAAA-BBBB". If either is Nothing, VB string
    ''' concatenation treats it as an empty string.
    ''' </summary>
    Public Function MagicStringWithTime() As String
        ' If any one of ATCId, ADEP or DEST is Nothing or empty, the result is "", which callers
        ' can use as a signal that no key exists. Or evaluates all three checks, which does no
        ' harm here because IsNullOrEmpty has no side effects.
        If (String.IsNullOrEmpty(ATCId) Or String.IsNullOrEmpty(ADEP) Or String.IsNullOrEmpty(DEST)) Then
            Return ""
        End If
        Dim MagicTimeString As New System.Text.StringBuilder
        MagicTimeString.Append(ATCId + "-")
        MagicTimeString.Append(DOF + "-" + STD + "-")
        MagicTimeString.Append(ADEP + "-")
        MagicTimeString.Append(DEST)
        Return MagicTimeString.ToString
    End Function


End Class
