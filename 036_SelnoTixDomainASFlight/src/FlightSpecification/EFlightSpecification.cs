/*
 * Holds the editable state of one flight plan specification: airports and alternates, routes, fuel
 * policy, masses, flight levels, ATC filing options and aircraft-derived limits, in one partial
 * class. Construction stores the user, stamps a UTC creation time and an identifier, then fills
 * defaults, some of them read from the user's loaded configuration. For each airport pair
 * (destination, ALT1, ALT2, DALT, PDP, RCF and RCF alternate), a Create method builds a route
 * controller through the shared factory locator, and GetFlightRouteController later picks the
 * stored controller by comparing airport identifiers. Aircraft-derived defaults are applied inside
 * a single auto operation transaction, and the ForceTOCTOD and IsReclearenceFlight setters open a
 * property transaction only when the value actually changes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.Aircraft.Entity;
using SelnoTix.Domain.ASEnrouteTerrainAnalysis;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASFlight.Entity.FlightATCItem18;
using SelnoTix.Domain.ASFlight.Entity.FlightLoad;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.Domain.ASFlight.Entity.GoogleLocalTime;
using SelnoTix.Domain.ASInterfaces;
using SelnoTix.Domain.ASInterfaces.Entity_Interfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Domain.ASRoute.FlightRouteController;
using SelnoTix.Domain.ASRoute.Route_entities;
using SelnoTix.Domain.Crew;
using SelnoTix.Utility.ASAviationCodes;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.TalnoRex;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Currency;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Time;
using SelnoTix.NavigationDatabase;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.Utilities.ASDesignPatterns;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using Newtonsoft.Json;

namespace SelnoTix.Domain.ASFlight.FlightSpecification
{
    public partial class EFlightSpecification : IEFlightSpecification, INotifyPropertyTransactionEnabledObject,
        ITransactionEnabledObject, INotifyPropertyChanged, IDataErrorInfo, IEquatable<EFlightSpecification>,
        Identifiable<Guid>
    {
        /// <summary>
        /// Backing field for FlightPlanningUseCase; the property setter writes an info log line on
        /// each assignment, and writing this field directly skips that log.
        /// </summary>
        private EFlightPlanningUseCase _flightPlanningUseCase;
        private ECrewMember m_Dispatcher;
        private ASMass m_DryOperatingMassUserSpecified;
        private INAVDataSet _navData;
        private RcfSettings m_RcfSettings;
        private EFlightSpecificationState m_State;
        /// <summary>
        /// Flight levels for the main route and for the alternate and special routes, kept as plain
        /// integers. With no aircraft state, initialiseDefaultValuesFromAircraft resets the main,
        /// ALT1, ALT2 and RCF alternate levels to 0 through their properties, but leaves the DALT
        /// and PDP levels untouched.
        /// </summary>
        private int _flightLevel;
        private int _flightlevelAlt1;
        private int _flightlevelAlt2;
        private int _flightlevelDAlt;
        private int _flightlevelPDP;
        private int _flightlevelRcfAlt;
        private bool m_AllowPaxOffLoad;
        private IEETOPSCircle m_ETOPSCircleCustom;
        /// <summary>
        /// ETOPS circles keyed by an integer; initialiseToDefaultValues sets this to null rather
        /// than to an empty dictionary, so readers must handle a missing dictionary.
        /// </summary>
        private Dictionary<int, IEETOPSCircle> m_ETOPSCirclesStructual;
        private IUser m_user;
        private EAircraftState m_AircraftState;
        /// <summary>
        /// Departure time in UTC. initialiseToDefaultValues sets it to a whole hour two hours
        /// ahead. Each Create...FlightRouteController call hands the DepartureTime value current at
        /// that moment to the factory.
        /// </summary>
        private DateTime m_DepartureTime;
        private IEATCTypeOfFlight m_ATCTypeOfFlight;
        private EAirport m_ADEP;
        private EAirport m_DEST;
        private EAirport m_ALT1;
        private EAirport m_ALT2;
        private EAirport m_DALT;
        private EAirport m_PDPEnrouteAlternateAirport;
        private EFlightRoute m_Route;
        private EFlightRoute m_ALT1Route;
        private EFlightRoute m_ALT2Route;
        private EFlightRoute m_DALTRoute;
        private EPDPRoute m_PDPRoute;
        private string m_CommercialFlightNumber;
        private string m_FLTNumber;
        private string m_OldFLTNumber;
        private string m_ATCCallsign;
        private string m_OldATCCallsign;
        private Guid m_UniqueId;
        private Guid m_SchGuid;
        private EFuelPolicy m_FuelPolicy;
        private EFuelPolicy m_OldFuelPolicy;
        private bool m_IsReducedContingencyFuel;
        private EAirport m_RCFAirport;
        private string m_RCFWaypoint;
        private ERCFRoute m_RCFRoute;
        private EAirport m_RCFAlternate;
        private EFlightRoute m_RCFALTRoute;
        private bool m_IsERAFlight;
        private EAirport m_ERAAirport;
        private bool m_IsExOPSFlight;
        /// <summary>
        /// Created as an empty list in initialiseToDefaultValues, not left null, so ExOPS airports
        /// can be appended without a null check right after construction.
        /// </summary>
        private List<IAirport> m_ExOPSAirportList;
        private IEnumerable<IEStandardAlternateAirport> m_StandardAlternateAirportList;
        private IEnumerable<IEFlightRoute> m_StandardAlternateATCRouteList;
        private IEnumerable<IAirport> m_AdequateAirportList;
        private IEnumerable<IAirport> m_AvailableAdequateAirportList;
        private IEnumerable<IAirport> m_UserDefinedAdequateAirportList;
        private IEnumerable<IAirport> m_DriftdownAirportList;
        private bool m_IsPDPPlanningFlight;
        private bool m_NeedPDPPlanningReCalc;
        private bool m_NeedPDPPlanningReset;
        private bool m_NeedPDPPlanningCalculationStopped;
        private bool m_ShouldUploadFMS;
        private bool m_IsUploadFMSEnabled;
        private bool m_ShouldUploadSET;
        private IEWindType m_SelectedWindType;
        private int m_SelectedWindTypeValue;
        private IELoadType m_SelectedLoadType;
        private ASMass m_SelectedZeroFuelMass;
        private ASMass m_Payload;
        private int m_TotalPax;
        private bool m_IncludeEETInATCRemarks;
        private ASMass m_TakeOffMassLimitRunwayAnalysis;
        private ASMass m_LandingMassLimitRunwayAnalysis;
        private ITransactionController m_subject;
        private IRADFLLimit m_RADFlightLevelLimit;
        private IRADFLLimit m_Alt1RADFlightLevelLimit;
        private IRADFLLimit m_Alt2RADFlightLevelLimit;
        private bool m_ShouldCarryMaxCargo;
        private bool m_AllowCargoOffLoad;
        private bool m_ShouldZZZZBeUsedAsDepartureAirportDesignator;
        private bool m_ShouldZZZZBeUsedAsDestinationAirportDesignator;
        private ESIDSTARCalculationSpecification m_SIDSTARCalculationOptions;
        private bool m_DisableFuelChecks;
        private string m_FuelCheckAtLeastEvery;
        private bool m_UseNONJARCalculation;
        private IEFlightRules m_FlightRules;
        private bool m_WasUploadedToCrewbriefing;
        private int m_CrewBriefingId;
        private bool m_ShouldUseIsolatedAerodromeProcedure;
        private bool m_UseSpecifiedATCRoutingForFiling;
        private bool m_DisableETOPS_E_ENT_E_EXT;
        private bool m_DisableETPPoints;
        private bool m_ShouldAlternate2BeUsedAsInfoOnly;
        private DateTime m_ScheduledTimeOfArrival;
        private DateTime m_EstimatedArrivalTime;
        private TimeSpan m_EtopsFlightTime;
        private ASLength m_EtopsFlightDistance;
        private TimeSpan m_AdequateFlightTime;
        private ASLength m_AdequateFlightDistance;
        private string m_OfpFreetext1;
        private string m_OfpFreetext2;
        private string m_OfpFreetext3;
        private IEReserveFuelSpecification m_FuelReserveSpecification;
        private EHoldingFuelSpecification m_HoldingFuelSpecification;
        private EnrouteTerrainAnalysisResult m_EnrouteTerrainAnalysisReport;
        private bool m_IsReclearenceFlight;
        private bool m_ForceTOCTOD;
        private int m_ReclearanceInFlightFlightlevel;
        private ASMass m_ReclearanceInFlightRemainingFuel;
        private IERoutePoint m_ReclearanceInFlightSelectedDecisionPoint;
        private PDPPoint m_PdpPoint;
        private ERunway m_DepartureRunway;
        private ERunway m_DestinationRunway;
        private ERunway m_ALT1Runway;
        private ERunway m_ALT2Runway;
        private ERunway m_DALTRunway;
        private IETaxiSpecification taxiSpecification;
        private bool m_InsertTOW_PLACEHOLDERInATCRemarks;
        private string m_URFMilitaryId;
        private string m_URFId;
        /// <summary>
        /// These four local time holders are created by field initializers, which run before the
        /// constructor body, so they exist even before initialiseToDefaultValues is called.
        /// </summary>
        private LocalTime m_departureLocalTime = new LocalTime();
        private LocalTime m_destintationLocalTime = new LocalTime();
        private LocalTime m_alt1LocalTime = new LocalTime();
        private LocalTime m_alt2LocalTime = new LocalTime();
        /// <summary>
        /// The field initializers here set the starting values before the constructor runs. With no
        /// aircraft state, initialiseDefaultValuesFromAircraft sets NumberOfAircrafts back to 1 and
        /// replaces ATCOtherInfoItem18 with a new empty item through the properties.
        /// </summary>
        private int m_NumberOfAircrafts = 1;
        private string m_ATCDispatcherOtherInfoItem18 = "";
        private IEFlightATCItem18 m_ATCOtherInfoItem18 = new EFlightATCItem18();
        private string m_ATCItem18AircraftTakeoffMass = "";
        private string m_AutoManual = "MAN";
        /// <summary>
        /// Masses start as zero pounds instead of null, so reading total fuel or a user-specified
        /// mass limit before anything is entered yields a zero mass.
        /// </summary>
        private ASMass m_TotalFuel = ASMass.Create<Pound>(0);
        private bool m_IsFMSProviderValid = true;
        private ASMass m_TakeOffMassLimitUserSpecified = ASMass.Create<Pound>(0);
        private ASMass m_LandingMassLimitUserSpecified = ASMass.Create<Pound>(0);
        /// <summary>
        /// Standard taxi time of 10 minutes; being readonly, it can only be assigned here or in a
        /// constructor.
        /// </summary>
        private readonly ASTime c_StandardTaxiTime = ASTime.Create<Minute>(10);
        private bool m_ShowMassAndBalanceWarningsOnFlightlog = true;

     /// <summary>
        /// Gets or sets a value indicating whether the flight was uploaded to crewbriefing.
        /// </summary>
        /// <value>
        /// <c>true</c> if the flight was uploaded to crewbriefing; otherwise, <c>false</c>.
        /// </value>
        public bool WasUploadedToCrewbriefing { get; set; }

    /// <summary>
        /// Gets or sets a value indicating whether the flight is a clone of an object that was uploaded to crewbriefing
        /// </summary>

        /// <value>
        ///   <c>true</c> if [was clone of uploaded to crewbriefing]; otherwise, <c>false</c>.
        /// </value>
        public bool WasCloneOfUploadedToCrewbriefing { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this instance was created as next leg flight.
        /// </summary>
        public bool IsCreatedAsNextLegFlight { get; set; }

        /// <summary>
        /// Gets or sets the flight planning use case.
        /// </summary>
        public EFlightPlanningUseCase FlightPlanningUseCase
        {
            get => _flightPlanningUseCase;
            set
            {
                _flightPlanningUseCase = value;

                // The logger is looked up by the runtime type, so a derived instance logs under
                // its own type name. Every assignment is logged, even one that repeats the current
                // value, and unlike ForceTOCTOD no property transaction is opened.
                ASLogManager.Instance
                    .GetLogger(GetType())
                    .Info($"{nameof(FlightPlanningUseCase)} set to {value}");
            }
        }

        #region CTOR, DTOR

        public EFlightSpecification(IUser user, Guid gufi)
        {
            // The user is stored first because initialiseToDefaultValues reads the configuration
            // for m_user; moving this assignment below that call would pass a null user to the
            // configuration lookup.
            this.m_user = user;
            CreatedDateTime = DateTime.UtcNow;
            // An empty Guid means no identifier was supplied, so a fresh one is generated. Any
            // other value is kept as given, so two specifications built with the same non-empty
            // gufi share the same Gufi.
            Gufi = gufi == Guid.Empty ? Guid.NewGuid() : gufi;
            // initialiseToDefaultValues is virtual and is called from this constructor, so an
            // override in a derived class runs before that derived class's own constructor body
            // has executed.
            initialiseToDefaultValues();
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Returns the correct route controller for the given airport pair
        /// </summary>
        /// <param name="departureAirport"></param>
        /// <param name="destinationAirport"></param>
        /// <returns></returns>
        public IFlightRouteController GetFlightRouteController(IAirport departureAirport, IAirport destinationAirport)
        {
            // Null arguments yield null instead of an exception.
            if (departureAirport == null || destinationAirport == null)
            {
                return null;
            }

            // If this specification has no departure or destination airport of its own, no
            // controller is returned, even when the requested destination matches an alternate.
            if ((DepartureAirport == null) || (DestinationAirport == null))
            {
                return null;
            }

            // Only the destination controller requires both identifiers to match. For example,
            // asking for the planned departure and destination pair returns
            // DestinationFlightRouteController. The same destination with a different departure
            // falls through to the alternate checks.
            if ((DepartureAirport.Identifier == departureAirport.Identifier) &&
                (DestinationAirport.Identifier == destinationAirport.Identifier))
            {
                return DestinationFlightRouteController;
            }

            // From here on only the destination argument is compared, so the departure argument
            // just needs to be non-null. The checks run in the order ALT1, ALT2, DALT, RCF
            // alternate, PDP alternate, and the first identifier match wins. For example, if ALT1
            // and DALT are the same airport, the ALT1 controller is returned.
            if (ALT1 != null && ALT1.Identifier == destinationAirport.Identifier)
            {
                return ALT1FlightRouteController;
            }

            if (ALT2 != null && ALT2.Identifier == destinationAirport.Identifier)
            {
                return ALT2FlightRouteController;
            }

            if (DALT != null && DALT.Identifier == destinationAirport.Identifier)
            {
                return DALTFlightRouteController;
            }

            // An RCF alternate match returns RCFAlternateFlightRouteController.
            if (RCFAlternate != null && RCFAlternate.Identifier == destinationAirport.Identifier)
            {
                return RCFAlternateFlightRouteController;
            }

            if (PDPEnrouteAlternateAirport != null &&
                PDPEnrouteAlternateAirport.Identifier == destinationAirport.Identifier)
            {
                return PDPFlightRouteController;
            }

            // Null when the destination matches none of the configured airports. A matched
            // controller can itself be null if its Create method was never called or was given a
            // null airport.
            return null;
        }

        /// <summary>
        /// Gets the destination flight route controller.
        /// </summary>
        /// <value>
        /// The destination flight route controller.
        /// </value>
        public IFlightRouteController DestinationFlightRouteController { get; private set; }

        /// <summary>
        /// Gets the ALT1 flight route controller.
        /// </summary>
        /// <value>
        /// The ALT1 flight route controller.
        /// </value>
        public IFlightRouteController ALT1FlightRouteController { get; private set; }

        /// <summary>
        /// Gets the ALT2 flight route controller.
        /// </summary>
        /// <value>
        /// The ALT2 flight route controller.
        /// </value>
        public IFlightRouteController ALT2FlightRouteController { get; private set; }

        /// <summary>
        /// Gets the DALT flight route controller.
        /// </summary>
        /// <value>
        /// The DALT flight route controller.
        /// </value>
        public IFlightRouteController DALTFlightRouteController { get; private set; }

        /// <summary>
        /// Gets the PDP flight route controller.
        /// </summary>
        /// <value>
        /// The PDP flight route controller.
        /// </value>
        public IFlightRouteController PDPFlightRouteController { get; private set; }

        /// <summary>
        /// Gets the RCF flight route controller.
        /// </summary>
        /// <value>
        /// The RCF flight route controller.
        /// </value>
        public IFlightRouteController RCFFlightRouteController { get; private set; }

        /// <summary>
        /// Gets the RCF alternate flight route controller.
        /// </summary>
        /// <value>
        /// The RCF alternate flight route controller.
        /// </value>
        public IFlightRouteController RCFAlternateFlightRouteController { get; private set; }

        /// <summary>
        /// Creates the destination flight route controller.
        /// </summary>
        /// <param name="departureAirport">The departure airport.</param>
        /// <param name="destinationAirport">The destination airport.</param>
        internal void CreateDestinationFlightRouteController(IAirport departureAirport, IAirport destinationAirport)
        {
            // A null airport clears the controller instead of keeping the previous one, so
            // GetFlightRouteController then yields null for the destination pair.
            if (departureAirport == null || destinationAirport == null)
            {
                DestinationFlightRouteController = null;
                return;
            }

            // The factory receives the user and the departure time as they are at this call. A
            // DateTime is passed by value, so a later change of DepartureTime reaches a newly
            // built controller only if this method is called again.
            this.DestinationFlightRouteController =
                FlightRouteControllerFactoryLocator
                    .ControllerFactory
                    .CreateFlightRouteController(User, DepartureTime, departureAirport, destinationAirport);
        }

        /// <summary>
        /// Creates the ALT1 flight route controller.
        /// </summary>
        /// <param name="departureAirport">The departure airport.</param>
        /// <param name="destinationAirport">The destination airport.</param>
        internal void CreateALT1FlightRouteController(IAirport departureAirport, IAirport destinationAirport)
        {
            // Follows the same pattern as CreateDestinationFlightRouteController. A null airport
            // clears ALT1FlightRouteController; otherwise a new controller replaces any existing
            // one.
            if (departureAirport == null || destinationAirport == null)
            {
                this.ALT1FlightRouteController = null;
                return;
            }

            this.ALT1FlightRouteController =
                FlightRouteControllerFactoryLocator
                    .ControllerFactory
                    .CreateFlightRouteController(User, DepartureTime, departureAirport, destinationAirport);
        }

        /// <summary>
        /// Creates the ALT2 flight route controller.
        /// </summary>
        /// <param name="departureAirport">The departure airport.</param>
        /// <param name="destinationAirport">The destination airport.</param>
        internal void CreateALT2FlightRouteController(IAirport departureAirport, IAirport destinationAirport)
        {
            // GetAlt2RouteDepartureAirport can supply the start airport for this pair that matches
            // the current UseNONJARCalculation setting.
            if (departureAirport == null || destinationAirport == null)
            {
                this.ALT2FlightRouteController = null;
                return;
            }

            this.ALT2FlightRouteController =
                FlightRouteControllerFactoryLocator
                    .ControllerFactory
                    .CreateFlightRouteController(User, DepartureTime, departureAirport, destinationAirport);
        }

        /// <summary>
        /// Gets the departure airport of the ALT2 route for the NJAR calculation
        /// </summary>
        /// <returns>The Alt2 Route Departure Airport</returns>
        public IAirport GetAlt2RouteDepartureAirport()
        {
            // With UseNONJARCalculation on, the ALT2 route starts at ALT1; otherwise it starts at
            // the destination. Either airport may be null if it has not been set, in which case
            // the ALT2 controller creation clears the controller.
            return UseNONJARCalculation ? ALT1 : DestinationAirport;
        }

        /// <summary>
        /// Creates the DALT flight route controller.
        /// </summary>
        /// <param name="departureAirport">The departure airport.</param>
        /// <param name="destinationAirport">The destination airport.</param>
        internal void CreateDALTFlightRouteController(IAirport departureAirport, IAirport destinationAirport)
        {
            // The controller built here is what GetFlightRouteController returns for a destination
            // matching DALT, but only after ALT1 and ALT2 have failed to match.
            if (departureAirport == null || destinationAirport == null)
            {
                DALTFlightRouteController = null;
                return;
            }

            this.DALTFlightRouteController =
                FlightRouteControllerFactoryLocator
                    .ControllerFactory
                    .CreateFlightRouteController(User, DepartureTime, departureAirport, destinationAirport);
        }

        /// <summary>
        /// Creates the PDP flight route controller.
        /// </summary>
        /// <param name="departureAirport">The departure airport.</param>
        /// <param name="destinationAirport">The destination airport.</param>
        internal void CreatePDPFlightRouteController(IAirport departureAirport, IAirport destinationAirport)
        {
            // GetFlightRouteController returns this controller when the requested destination
            // matches PDPEnrouteAlternateAirport, which is the last of its checks.
            if (departureAirport == null || destinationAirport == null)
            {
                PDPFlightRouteController = null;
                return;
            }

            this.PDPFlightRouteController =
                FlightRouteControllerFactoryLocator
                    .ControllerFactory
                    .CreateFlightRouteController(User, DepartureTime, departureAirport, destinationAirport);
        }

        /// <summary>
        /// Creates the RCF flight route controller.
        /// </summary>
        /// <param name="departureAirport">The departure airport.</param>
        /// <param name="destinationAirport">The destination airport.</param>
        internal void CreateRCFFlightRouteController(IAirport departureAirport, IAirport destinationAirport)
        {
            if (departureAirport == null || destinationAirport == null)
            {
                RCFFlightRouteController = null;
                return;
            }

            this.RCFFlightRouteController =
                FlightRouteControllerFactoryLocator
                    .ControllerFactory
                    .CreateFlightRouteController(User, DepartureTime, departureAirport, destinationAirport);
        }

        /// <summary>
        /// Creates the RCF Alternate flight route controller.
        /// </summary>
        /// <param name="departureAirport">The departure airport.</param>
        /// <param name="destinationAirport">The destination airport.</param>
        internal void CreateRCFAlternateFlightRouteController(IAirport departureAirport, IAirport destinationAirport)
        {
            // GetFlightRouteController returns this controller when the requested destination
            // matches RCFAlternate and none of ALT1, ALT2 or DALT matched first.
            if (departureAirport == null || destinationAirport == null)
            {
                RCFAlternateFlightRouteController = null;
                return;
            }

            this.RCFAlternateFlightRouteController =
                FlightRouteControllerFactoryLocator
                    .ControllerFactory
                    .CreateFlightRouteController(User, DepartureTime, departureAirport, destinationAirport);
        }


        /// <summary>
        /// Resets the specification to its defaults and always returns true. Airports and the route
        /// are cleared directly on their fields, while FlightRules, ATCTypeOfFlight and the
        /// specification objects go through their properties, so any setter logic runs only for
        /// those.
        /// </summary>
        protected virtual bool initialiseToDefaultValues()
        {
            m_State = new EFlightSpecificationState();
            m_AircraftState = null;
            ShouldInitializeFlightlevel = true;
            FilingFlightLevelUnit = FilingFlightLevelUnit.FlightLevel;
            var tempTime = DateTime.UtcNow;

            // Add two hours
            tempTime = tempTime.AddHours(2);

            // Minutes and seconds are dropped after adding two hours. For example, 13:47 UTC
            // becomes 15:00 UTC, and 22:30 becomes 00:00 on the next day, because AddHours handles
            // the day and month rollover before the components are read.
            m_DepartureTime = new DateTime(tempTime.Year, tempTime.Month, tempTime.Day, tempTime.Hour, 0, 0,
                DateTimeKind.Utc);

            m_ADEP = null;
            m_DEST = null;
            m_ALT1 = null;
            m_ALT2 = null;
            FlightRules = new EInstrumentalFlightRules();

            m_Route = null;
            m_UniqueId = Guid.NewGuid();
            // This default policy can be replaced by null later:
            // initialiseDefaultValuesFromAircraft sets FuelPolicy to null when no aircraft state
            // is present, so readers cannot assume a policy exists.
            m_FuelPolicy = new EValueFuelPolicy(FuelLoadPolicyType.PolicyAU, ASMass.Create<Pound>(0));
            m_SelectedWindType = new ForecastedWindType();
            m_SelectedLoadType = new ECargoType();
            m_SelectedZeroFuelMass = ASMass.Create<Pound>(0);
            m_Payload = ASMass.Create<Pound>(0);
            m_TotalPax = 0;
            m_IsReducedContingencyFuel = false;
            m_RCFAirport = null;
            m_IsERAFlight = false;
            m_ERAAirport = null;
            m_ETOPSCircleCustom = null;
            m_ETOPSCirclesStructual = null;
            m_IsExOPSFlight = false;
            m_ExOPSAirportList = new List<IAirport>();
            ATCTypeOfFlight = new EATCTypeOfFlight(IEATCTypeOfFlightEnum.IFR_FLIGHT);
            // The configuration is loaded for m_user, which the constructor has already set. A
            // single IncludeSIDSTARInATC flag drives all three SID/STAR inclusion settings, so
            // they start out equal.
            var loadedConfiguration = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(m_user);
            var includeSIDSTARInAtc = loadedConfiguration.StamData.IncludeSIDSTARInATC;
            IncludeSIDSTARInATCRoute = includeSIDSTARInAtc;
            IncludeSIDInATCRoute = includeSIDSTARInAtc;
            IncludeSTARInATCRoute = includeSIDSTARInAtc;
            SIDSTARCalculationOptions = SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification();
            FlightLevelOptimizationSpecification = new EFlightLevelOptimizationSpecification();
            ReserveFuelSpecification = new EReserveFuelSpecification();
            HoldingFuelSpecification = new EHoldingFuelSpecification();
            // The icing percentage comes from the application-wide settings, not from the user's
            // loaded configuration used just above and below.
            IcingPercentage = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.DefaultIcingPercentage;
            PassThroughDataList = null;
            this.m_InsertTOW_PLACEHOLDERInATCRemarks = false;
            // The currency and EASA fuel scheme defaults come from the same per-user
            // configuration. UseEuroAsDefaultCurrency then decides which unit DefaultCurrencyUnit
            // returns.
            UseEuroAsDefaultCurrency = loadedConfiguration.StamData.UseEuroAsDefaultCurrency;
            UseEasaFuelScheme = loadedConfiguration.Features.UseEasaFuelSchemeBool;

            return true;
        }

        /// <summary>
        /// When called it returns a string that fits for the operation that is currently active 
        /// </summary>
        /// <returns></returns>
        public string CreateDefaultFilename()
        {
            // The placeholders "DEP" and "DEST" stand in when an airport is not set, so the name
            // can be built at any stage of editing.
            string departure = (DepartureAirport != null) ? DepartureAirport.Identifier : "DEP";
            string destination = (DestinationAirport != null) ? DestinationAirport.Identifier : "DEST";
            // The invariant culture keeps the digits and separators the same whatever the
            // machine's locale. The pattern gives year, month and day, a spaced dash, then the
            // hour and minute in 24-hour form.
            var systemTime = DepartureTime.ToString("yyyyMMdd - HHmm", System.Globalization.CultureInfo.InvariantCulture);


            string loadedUser = "USER";
            if (User != null && User.UserName != null)
            {
                // The account prefix is wrapped in square brackets. If AccountPrefix is null,
                // string concatenation treats it as empty and the result is just "[]".
                loadedUser = "[" + User.UserName.AccountPrefix + "]";
            }

            string fltnumber = FLTNumber;
            // With no airports and no user, the result reads "DEP - DEST - " followed by the
            // formatted time, then " USER - " and the flight number. A null FLTNumber interpolates
            // as an empty string, so the name then ends in "- ".
            return $"{departure} - {destination} - {systemTime} {loadedUser} - {fltnumber}";
        }

        /// <summary>
        /// Applies aircraft-derived defaults inside one ASAutoOperationTransaction and always
        /// returns true. Commit is the last step before the using block disposes the transaction,
        /// so an exception thrown earlier skips the commit.
        /// </summary>
        protected virtual bool initialiseDefaultValuesFromAircraft()
        {
            using (var transaction = new ASAutoOperationTransaction(this, "Initialising aircraft from default values"))
            {
                if (this.m_AircraftState == null)
                {
                    // With no aircraft state, counts, item 18 info, flight levels, actual fuel,
                    // the fuel policy and the ExOPS and FMS upload flags are reset through their
                    // properties.
                    NumberOfAircrafts = 1;
                    ATCOtherInfoItem18 = new EFlightATCItem18();
                    Flightlevel = 0;
                    FlightlevelAlt1 = 0;
                    FlightlevelAlt2 = 0;
                    FlightlevelRcfAlt = 0;
                    ActualFuel = ASMass.Create<Pound>(0);
                    FuelPolicy = null;
                    IsExOPSFlight = false;
                    IsUploadFMSEnabled = false;
                    ShouldUploadFMS = false;
                }
                else
                {
                    EAircraftStructureProfileList AircraftSpecificProfiles = null;
                    if ((this.AircraftState.Aircraft != null) && (this.AircraftState.Aircraft.Type != null))
                    {
                        // Everything in this branch needs an EAircraft. An aircraft of any other
                        // type skips the FMS, SET, mass limit, profile and certification steps,
                        // and AircraftSpecificProfiles stays null.
                        var concreteAircraft = this.Aircraft as EAircraft;
                        if (concreteAircraft != null)
                        {
                            // FMS upload is enabled only when exactly one FMS provider is
                            // configured. With none or several, IsUploadFMSEnabled and
                            // ShouldUploadFMS keep whatever values they already had.
                            if (concreteAircraft.FMSProviders.Count == 1)
                            {
                                IsUploadFMSEnabled = true;
                                ShouldUploadFMS = concreteAircraft.FMS.UploadFlightsToFMSAsDefault;
                            }
                            if (concreteAircraft.ShouldPrintSingleEngineOpsReport)
                            {
                                // ShouldUploadSET is only ever set to true here and never cleared,
                                // so a true value survives a switch to an aircraft that does not
                                // print the single-engine report.
                                ShouldUploadSET = true;
                            }
                            var concreteType = concreteAircraft.Type as EAircraftType;
                            if( concreteType != null )
                            {
                                AircraftSpecificProfiles = concreteType.ConfigurationList;
                            }
                            // Structural mass limits come from the aircraft type; speed and fuel
                            // burn deviations come from the individual aircraft.
                            this.TakeOffMassLimitStructural = this.Aircraft.Type.MaxTakeOffMass;
                            this.LandingMassLimitStructural = this.Aircraft.Type.MaxLandingMass;
                            this.AircraftSpeedDeviation = this.Aircraft.SpeedDeviation;
                            this.AircraftFuelBurnDeviation = this.Aircraft.FuelBurnDeviation;

                            // The uploaded mass limits are cleared, so values tied to a previous
                            // aircraft do not remain after the aircraft defaults are applied.
                            this.TakeOffMassLimitCBUploaded = null;
                            this.LandingMassLimitCBUploaded = null;
                        }
                        if (AircraftSpecificProfiles != null)
                        {
                            EAircraftStructureProfile selectedProfile = null;
                            // The default profile wins if one exists; otherwise the first non-null
                            // profile in enumeration order is used. For example, profiles [null,
                            // A, B] with no default select A.
                            if (AircraftSpecificProfiles.ContainsDefault())
                            {
                                selectedProfile = AircraftSpecificProfiles.GetDefault();
                            }
                            else
                            {
                                if (AircraftSpecificProfiles.GetEnumerator() != null)
                                {
                                    foreach (var profile in AircraftSpecificProfiles)
                                    {
                                        if ((selectedProfile == null) && (profile != null))
                                        {
                                            selectedProfile = profile;
                                            break;
                                        }
                                    }
                                }
                            }

                            if ((selectedProfile != null) && (selectedProfile.StructureSpecification != null))
                            {
                                // Actual fuel is capped at the selected profile's maximum
                                // capacity. For example, 60,000 lb loaded with a 50,000 lb
                                // capacity becomes 50,000 lb, while a smaller load is left
                                // unchanged.
                                ASMass maxTotalFuelLoad = selectedProfile.StructureSpecification.MaximumFuelCapacity();
                                if (maxTotalFuelLoad < ActualFuel)
                                {
                                    ActualFuel = maxTotalFuelLoad;
                                }
                            }
                        }

                        // initialise the default ETOPS flight time cert
                        if (concreteAircraft != null)
                        {
                            // The NJAR choice is copied from the aircraft, which changes what
                            // GetAlt2RouteDepartureAirport returns from then on.
                            UseNONJARCalculation = concreteAircraft.UseNJARCalculation;

                            // If several ETOPS certifications exist, the last one in the list
                            // wins, while the adequate certification below takes the first. When a
                            // certification is absent, the earlier time and distance values are
                            // kept.
                            var etopsCert =
                                concreteAircraft.AircraftCertifications.OfType<EAircraftETOPSCertification>()
                                    .LastOrDefault();
                            if (etopsCert != null)
                            {
                                this.ETOPSFlightTime = etopsCert.EmergencyFlightTime.AsTimeSpan();
                                this.ETOPSFlightDistance = etopsCert.EmergencyFlightDistance;
                            }

                            var adequateCert =
                                concreteAircraft.AircraftCertifications.OfType<EAircraftAdequateCertification>()
                                    .FirstOrDefault();
                            if (adequateCert != null)
                            {
                                this.AdequateFlightDistance = adequateCert.EmergencyFlightDistance;
                                this.AdequateFlightTime = adequateCert.EmergencyFlightTime.AsTimeSpan();
                            }
                        }
                    }
                }

                // UpdateFlightRules runs in both branches, inside the transaction and before the
                // commit, so its changes are committed together with the aircraft defaults.
                UpdateFlightRules();

                transaction.Commit();
            }

            return true;
        }

        #endregion

        #region Public Properties

        public bool UseEuroAsDefaultCurrency { get; set; }

        public bool UseEasaFuelScheme { get; set; }

        public ICurrencyUnit DefaultCurrencyUnit
        {
            get
            {
                // A new Euro or Dollar instance is created on every read, chosen by
                // UseEuroAsDefaultCurrency, whose starting value comes from the user's
                // configuration.
                if (UseEuroAsDefaultCurrency)
                {
                    return new Euro();
                }
                return new Dollar();
            }
        }

        public string ATCEndurance { get; set; }

        public string ATCTotalEET { get; set; }

        public bool UseFixedTotalEET { get; set; }


        public bool ForceTOCTOD
        {
            get => m_ForceTOCTOD;
            set
            {
                // Assigning the current value does nothing, so no transaction is begun. Only a
                // real change opens a property transaction named after the property, assigns the
                // field and commits it.
                if (m_ForceTOCTOD != value)
                {
                    using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, nameof(ForceTOCTOD)))
                    {
                        m_ForceTOCTOD = value;

                        // The commit comes after the assignment and before the using block ends.
                        // If anything between them throws, the commit is skipped and the
                        // transaction is only disposed.
                        transaction.Commit();
                    }
                }
            }
        }

        /// <summary>
        /// Indicates if the mission is a reclearance flight.
        /// </summary>
        public bool IsReclearenceFlight
        {
            get => m_IsReclearenceFlight;
            set
            {
                // Uses the same change-guarded pattern as ForceTOCTOD: an equal value opens no
                // transaction, and a new value is assigned and committed inside a property
                // transaction named after IsReclearenceFlight.
                if (m_IsReclearenceFlight != value)
                {
                    using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, nameof(IsReclearenceFlight)))
                    {
                        m_IsReclearenceFlight = value;
                        transaction.Commit();
                    }
                }
            }
        }


        #endregion
    }
}
