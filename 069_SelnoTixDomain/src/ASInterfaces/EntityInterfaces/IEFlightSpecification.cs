using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Currency;
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.Enums;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Everything a dispatcher sets when planning one flight: fuel, aircraft, airports, routes, ATC
    /// filing, costs and Crew Briefing links.
    /// </summary>
    public interface IEFlightSpecification
    {
        bool WasUploadedToCrewbriefing { get; set; }

        /// <summary>
        /// If Flight have WasUploadedToCrewbriefing and flight is duplicated and flight date is changed
        /// </summary>
        bool WasCloneOfUploadedToCrewbriefing { get; set; }

        /// <summary>
        /// If Flight is created as a copy of an uploaded flight, and same date.
        /// </summary>
        bool IsCreatedAsNextLegFlight { get; set; }
        /// <summary>
        /// Fuel inputs. CompanyFuel is read-only and derived; ballast, actual and manual fuel are
        /// set by the user.
        /// </summary>
        IEFuelRule FuelRule { get; set; }
        ASMass BallastFuel { get; set; }
        ASMass ActualFuel { get; set; }
        ASMass CompanyFuel { get; }
        ASMass ManualFuel { get; set; }
        IETaxiSpecification TaxiSpecification { get; set; }

        /// <summary>
        /// Should Reduce Isolated Aerodrome Contingency Fuel be used (Rule 18 modification)
        /// </summary>
        bool IsERAFlight { get; }

        /// <summary>
        /// should Exceptional OPS Rule 7.1.4.&quot; be used
        /// </summary>
        bool IsExOPSFlight { get; set; }

        /// <summary>
        /// Exceptional OPS list if IsExOPSFlight is selected
        /// </summary>
        List<IAirport> ExOPSAirportList { get; set; }

        /// <summary>
        /// Should the Reduce Contingency Fuel to 5% be selected
        /// </summary>
        bool IsReducedContingencyFuel { get; }
        IEReserveFuelSpecification ReserveFuelSpecification { get; set; }

        /// <summary>
        /// Chosen aircraft for flight. Used for calculation. Contains properties for calculation such as Weight, Seats,
        /// </summary>
        IEAircraft Aircraft { get; }

        /// <summary>
        /// State of the chosen aircraft to better predict the flight path and MinimumRequiredFuel.
        /// Contains properties such as passenger count, catering weight, deiceing weight, cargo weight.
        /// </summary>
        IEAircraftState AircraftState { get; set; }
        IEAircraftType AircraftType { get; }
        /// <summary>
        /// LandingMassLimit is derived from the aircraft; LastCalculatedLandingMass keeps the most
        /// recent calculation result for comparison.
        /// </summary>
        ASMass LandingMassLimit { get; }
        ASMass LastCalculatedLandingMass { get; set; }
        /// <summary>
        /// Alternates and departure alternate, each with a runway for analysis and, for ALT1 and
        /// ALT2, a route string.
        /// </summary>
        IAirport ALT1 { get; set; }
        IEAnalysisEnabledRunway RunwayAnalysisALT1Runway { get; set; }
        string RouteToALT1 { get; set; }
        IAirport ALT2 { get; set; }
        IEAnalysisEnabledRunway RunwayAnalysisALT2Runway { get; set; }
        string RouteToALT2 { get; set; }
        IAirport DALT { get; set; }
        IEAnalysisEnabledRunway RunwayAnalysisDALTRunway { get; set; }
        IAirport DepartureAirport { get; set; }
        IEAnalysisEnabledRunway RunwayAnalysisDepartureRunway { get; set; }
        /// <summary>
        /// Departure and destination FIRs are read-only and follow from the chosen airports.
        /// </summary>
        string DepartureFIR { get; }
        IAirport DestinationAirport { get; set; }
        IEAnalysisEnabledRunway RunwayAnalysisDestinationRunway { get; set; }
        string DestinationFIR { get; }
        IEnumerable<IEAirspace> FirList { get; }
        /// <summary>
        /// Airports used by the ERA and reduced contingency fuel options; they matter only when
        /// those options apply.
        /// </summary>
        IAirport ERAAirport { get; set; }
        IAirport RCFAirport { get; set; }

        /// <summary>
        /// Alternate for specified destination if IsReducedContingencyFuel is required and selected.
        /// Specified destination/Alternate Airport
        /// </summary>
        IAirport RCFAlternate { get; set; }

        /// <summary>
        /// Time of the last route optimisation, used to tell whether the route is out of date.
        /// </summary>
        DateTime LastOptimizedRouteTime { get; set; }
        string RouteToDestination { get; set; }
        IEnumerable<IEStandardAlternateAirport> StandardAlternateAirportList { get; set; }
        IEnumerable<IEFlightRoute> StandardAlternateATCRouteList { get; set; }
        IEnumerable<IAirport> AdequateAirportList { get; set; }
        /// <summary>
        /// Adequate airports: the full list, the subset still available, and those the user added.
        /// </summary>
        IEnumerable<IAirport> AvailableAdequateAirportList { get; set; }
        IEnumerable<IAirport> UserDefinedAdequateAirportList { get; set; }
        /// <summary>
        /// Item 18 as typed by the dispatcher, the editable Item 18 model, and the read-only Item
        /// 18 derived for filing.
        /// </summary>
        string ATCDispatcherOtherInfoItem18 { get; set; }
        IEFlightATCItem18 ATCOtherInfoItem18 { get; set; }
        IEFlightATCItem18 ATCItem18 { get; }
        IEATCTypeOfFlight ATCTypeOfFlight { get; set; }
        /// <summary>
        /// When set, ZZZZ is filed as the airport designator and the name goes to Item 18.
        /// </summary>
        bool ShouldZZZZBeUsedAsDepartureAirportDesignator { get; set; }
        bool ShouldZZZZBeUsedAsDestinationAirportDesignator { get; set; }

        /// <summary>
        /// Manually town AFTN addresses
        /// </summary>
        IAFTNAddressesCollection UserSpecifiedAFTNAdresses { get; set; }

        /// <summary>
        /// The combined flag and the separate SID and STAR flags each control whether procedures
        /// appear in the filed ATC route.
        /// </summary>
        bool IncludeSIDSTARInATCRoute { get; set; }
        bool IncludeSIDInATCRoute { get; set; }
        bool IncludeSTARInATCRoute { get; set; }
        /// <summary>
        /// Identifier of the flight; see also UniqueId and Gufi.
        /// </summary>
        Guid GetIdentifier();

        /// <summary>
        /// Always used max 7 characters. => "^[a-zA-Z0-9]{1,7}$" Only alphanumeric characters alowed
        /// </summary>
        string FLTNumber { get; set; }

        /// <summary>
        /// 8-character ATC Field 7 callsign
        /// </summary>
        string ATCCallsign { get; set; }

        /// <summary>
        /// Max 8 characters
        /// </summary>
        string CommercialFlightNumber { get; set; }

        /// <summary>
        /// Related to ETOPSReport
        /// </summary>
        string AutoManual { get; set; }

        /// <summary>
        /// Number of aircraft departing.
        /// </summary>
        int NumberOfAircrafts { get; set; }
        /// <summary>
        /// UniqueId is settable, while Gufi and CreatedDateTime are read-only once created.
        /// </summary>
        IUser User { get; set; }
        Guid UniqueId { get; set; }
        DateTime CreatedDateTime { get; }
        /// <summary>
        /// Switches that turn off ETOPS entry/exit points and ETP points.
        /// </summary>
        bool DisableETOPS_E_ENT_E_EXT { get; set; }
        bool DisableETPPoints { get; set; }
        /// <summary>
        /// Read-only; when true, alternate 2 is shown for information only.
        /// </summary>
        bool ShouldAlternate2BeUsedAsInfoOnly { get; }
        bool ShouldUseIsolatedAerodromeProcedure { get; set; }
        bool UseSpecifiedATCRoutingForFiling { get; set; }

        /// <summary>
        /// Requires ZZZ in item 13
        /// </summary>
        DateTime DepartureTime { get; set; }

        /// <summary>
        /// Requires ZZZ in item 16
        /// </summary>
        DateTime ScheduledTimeOfArrival { get; set; }
        DateTime EstimatedArrivalTime { get; set; }
        /// <summary>
        /// Each flight level is set with its source, and the latest source is kept so that
        /// lower-priority inputs can be told apart from manual ones.
        /// </summary>
        void SetFlightLevel(int newValue, EFlightLevelSource source);
        EFlightLevelSource LatestFlightLevelSource { get; }
        int Flightlevel { get; }
        void SetFlightLevelAlt1(int newValue, EFlightLevelSource source);
        EFlightLevelSource LatestFlightLevelAlt1Source { get; }
        int FlightlevelAlt1 { get; }
        void SetFlightLevelAlt2(int newValue, EFlightLevelSource source);
        EFlightLevelSource LatestFlightLevelAlt2Source { get; }
        int FlightlevelAlt2 { get; }
        void SetFlightLevelDAlt(int newValue, EFlightLevelSource source);
        EFlightLevelSource LatestFlightLevelDAltSource { get; }
        int FlightlevelDAlt { get; }
        void SetFlightLevelPDP(int newValue, EFlightLevelSource source);
        EFlightLevelSource LatestFlightLevelPDPSource { get; }
        int FlightlevelPDP { get; }
        /// <summary>
        /// Builds the filed ATC route from a route; useSpecifiedRoute chooses the specified ATC
        /// routing instead of the computed one.
        /// </summary>
        string GetATCRoute(IEFlightRoute route, bool useSpecifiedRoute);
        int SelectedWindTypeValue { get; set; }
        bool UseNONJARCalculation { get; set; }

        /// <summary>
        /// When a flight has a link to a flight in the Crew Briefing Tool (webservice) allow calculation against the planned AD to be used
        /// </summary>
        int CrewBriefingId { get; set; }
        /// <summary>
        /// Extra data passed through unchanged from external systems, with their ids.
        /// </summary>
        List<IEPassThroughData> PassThroughDataList { get; set; }
        string URFMilitaryId { get; set; }
        string URFId { get; set; }
        string ExternalFlightId { get; set; }
        int ScheduleFlightId { get; set; }
        Guid Gufi { get; }
        Guid TelemetryIdentifier { get; set; }
        /// <summary>
        /// Countries and FIRs the route planner avoids.
        /// </summary>
        List<ICountryDisplayItem> AvoidCountryList { get; set; }
        List<IEAirspace> AvoidFIRList { get; set; }
        IENextLegFlightSpecification NextLegSpecification { get; set; }
        /// <summary>
        /// Fuel price given per gallon, litre or pound; DefaultCurrencyUnit follows
        /// UseEuroAsDefaultCurrency.
        /// </summary>
        ASMoney FuelCostPerGallon { get; set; }
        ASMoney FuelCostPerLiter { get; set; }
        ASMoney FuelCostPerLbs { get; set; }
        bool UseEuroAsDefaultCurrency { get; set; }
        ICurrencyUnit DefaultCurrencyUnit { get; }
        string RWATLR { get; set; }

        string UploadReason { get; set; }
        
        /// <summary>
        /// Total souls on board: crew plus passengers.
        /// </summary>
        int GetTotalSoulsOnboard();

        /// <summary>
        /// CrewBriefing Value
        /// Disable DLS, EuroControl, TrafficFlow, ICAO messages ICA and ARR messsages, ATS 04FiV090
        /// </summary>
        bool IsReclearenceFlight { get; set; }

        /// <summary>
        /// CrewBriefing PDP Values
        /// </summary>
        bool IsPDPPlanningFlight { get; set; }
        /// <summary>
        /// Enroute alternate for PDP planning; it matters only when IsPDPPlanningFlight is set.
        /// </summary>
        IAirport PDPEnrouteAlternateAirport { get; set; }
        /// <summary>
        /// IsLocalFlight is read-only and derived from the flight's own data.
        /// </summary>
        bool IsLocalFlight { get; }
        IEMelSpecification MelSpecification { get; set; }
        IEFlightRules FlightRules { get; set; }
        IEFuelStatistic FuelStatistic { get; set; }
        /// <summary>
        /// Extra SID, STAR and alternate leg distances. Null means no extra distance was given,
        /// which differs from zero.
        /// </summary>
        int? AdditionalSIDDistance { get; set; }
        int? AdditionalSTARDistance { get; set; }
        int? AdditionalDEPALT1Distance { get; set; }
        int? AdditionalSTARAlt1Distance { get; set; }
        int? AdditionalDEPALT2Distance { get; set; }
        int? AdditionalSTARAlt2Distance { get; set; }
        int? AdditionalDEPTOALTDistance { get; set; }
        int? AdditionalSTARTOAltDistance { get; set; }
        IESIDSTARCalculationSpecification SIDSTARCalculationOptions { get; set; }
        /// <summary>
        /// Transaction controller that groups edits to this flight so they can be committed or
        /// rolled back together.
        /// </summary>
        ITransactionController TransactionController { get; set; }
        /// <summary>
        /// Set when the route lies below grid MORA; GridMoraWarning holds the message shown.
        /// </summary>
        bool IsFlightBelowGridMora { get; set; }
        string GridMoraWarning { get; set; }
        /// <summary>
        /// Sign-off method and the captured signature, stored as a Base64 string.
        /// </summary>
        ESignatureSignoffMethodType SignatureSignoffMethod { get; set; }
        string SignatureAsBase64 { get; set; }
        /// <summary>
        /// Default file name for saving or exporting this flight.
        /// </summary>
        string CreateDefaultFilename();
        string RiskAssessment_Embed_key { get; set; }
        string RiskAssessment_Token { get; set; }
    }
}
